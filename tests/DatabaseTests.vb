' Rules of the ADODB replacement (stubs/ADODB.vb) that the program's SQL and recordsets rest on.
Public Class DatabaseTests
    ''' <summary>
    ''' The program's shared connection, opened on the fresh database each test gets.
    ''' </summary>
    Private ReadOnly cn As ADODB.Connection

    Public Sub New()
        FreshDatabase()
        Global.ObviRel.ModDatabaseConnection.OpenCon()
        cn = Global.ObviRel.ModDatabaseConnection.cn
    End Sub

    Private Function Query(sql As String) As ADODB.Recordset
        Dim rs As New ADODB.Recordset
        ' A static cursor is used so RecordCount can be read.
        rs.Open(sql, cn, ADODB.CursorTypeEnum.adOpenStatic)
        Return rs
    End Function

    <Fact>
    Public Sub DeleteStarFromDeletesTheRows()
        cn.Execute("insert into tbl_StaffCount(NatEMIS, Quantity) values (1, 5)")
        Dim affected As Object = Nothing
        ' The Delete * form must run, and it reports one affected row through the second argument.
        cn.Execute("Delete * from tbl_StaffCount where NatEMIS = 1", affected)
        Assert.Equal(1, affected)
        Assert.True(Query("select * from tbl_StaffCount").EOF)
    End Sub

    <Fact>
    Public Sub YesAndNoAreOneAndZero()
        ' Bare Yes and No are stored as 1 and 0, so No matches row 2 while the text 'No' does not.
        cn.Execute("insert into tbl_Learner_Race(NatEMIS, LSEN_YN) values (1, Yes)")
        cn.Execute("insert into tbl_Learner_Race(NatEMIS, LSEN_YN) values (2, No)")
        Assert.Equal(2.0, Query("select NatEMIS from tbl_Learner_Race where LSEN_YN = No and LSEN_YN <> 'No'")("natemis").Value)
    End Sub

    <Fact>
    Public Sub NumberRunIntoKeywordIsRead()
        cn.Execute("insert into tbl_AnnexureA(NatEmis, DataYear, ProvinceCD) values (1, 2021, 7)")
        ' 2021 runs straight into and; the row must still be found.
        Assert.Equal(1, Query("select * from tbl_AnnexureA where DataYear =2021and ProvinceCD = 7").RecordCount)
    End Sub

    <Fact>
    Public Sub UnnamedExpressionsAreExprByPlace()
        cn.Execute("insert into tbl_AnnexureA(NatEmis, Quantity) values (1, 3), (1, 4)")
        Dim rs = Query("Select NatEmis, sum(Quantity), count(*) AS Rows from tbl_AnnexureA group by NatEmis")
        ' An unnamed expression is named Expr plus a number from its place, here Expr1001 for the
        ' sum; field names are matched regardless of case, and sums and counts come back as Long.
        Assert.Equal(7L, rs.Fields("Expr1001").Value)
        Assert.Equal(2L, rs.Fields("rows").Value)
    End Sub

    <Fact>
    Public Sub YesNoColumnsComeBackAsBoolean()
        Dim rs = Query("select * from GlobalSec")
        Assert.IsType(Of Boolean)(rs.Fields("SystemAdmin").Value)
        ' Fields can also be read by position; column 3 of GlobalSec holds True.
        Assert.True(rs.Fields(3).Value = True)
    End Sub

    <Fact>
    Public Sub CommandFillsPlaceholdersInOrder()
        Dim cmd As New ADODB.Command With {.ActiveConnection = cn, .CommandText = "insert into tbl_Learner_AgePromotion(NatEMIS, Age, Quantity) values (?, ?, ?)"}
        ' The array fills the question marks in order; the second query takes its values from
        ' appended parameters instead.
        cmd.Execute(Nothing, New Object() {9, "20", 3})
        cmd.CommandText = "select Quantity from tbl_Learner_AgePromotion where NatEMIS = ? and Age = ?"
        cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, , 9))
        cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 50, "20"))
        Dim rs As New ADODB.Recordset
        rs.Open(cmd)
        Assert.Equal(3L, rs!Quantity.Value)
    End Sub

    <Fact>
    Public Sub AddNewAndUpdateWriteBack()
        Dim rs = Query("Select * from tbl_educator_information")
        ' AddNew then Update inserts a row; an unset numeric column reads back as 0, and Update on
        ' the re-queried row changes that row, leaving a single row.
        rs.AddNew()
        rs.Fields("idnumber").Value = "8001015009087"
        rs.Fields("activestatus").Value = True
        rs.Update()
        rs = Query("select * from tbl_Educator_Information where IDNumber = '8001015009087' and ActiveStatus = true")
        Assert.Equal(0L, rs.Fields("QualificationCategory").Value)
        rs.Fields("Surname").Value = "Dlamini"
        rs.Update()
        Assert.Equal("Dlamini", Query("select Surname from tbl_Educator_Information").Fields(0).Value)
    End Sub

    <Fact>
    Public Sub RecordCountCountsTheRows()
        cn.Execute("insert into tbl_General_Information(NatEMIS, ProvinceCD) values (700000001, 7), (700000002, 7), (100000001, 1)")
        ' Two of the three rows have province 7.
        Assert.Equal(2, Query("SELECT NatEMIS FROM tbl_General_Information where provincecd = 7").RecordCount)
    End Sub

    <Fact>
    Public Sub AMissingFileIsRefusedAndNotMade()
        ' A random name in the temp folder ensures the file does not exist; opening it must fail
        ' and create no file.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mdb")
        Dim other As New ADODB.Connection
        other.Properties("Data Source").Value = path
        Assert.ThrowsAny(Of Exception)(Sub() other.Open())
        Assert.False(IO.File.Exists(path))
    End Sub
End Class
