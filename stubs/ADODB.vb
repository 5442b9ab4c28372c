' Replacement for ADODB (ActiveX Data Objects over the Jet engine, COM, not on this machine): the same classes, run
' over a SQLite file through Mono.Data.Sqlite. The Jet SQL the program sends is read as Jet read it.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.ADODB
    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adSingle = 4
        adDouble = 5
        adVarChar = 200
        adVarWChar = 202
    End Enum
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockOptimistic = 3
    End Enum
    Public Enum CommandTypeEnum
        adCmdText = 1
    End Enum
    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum
    Public Enum CursorOptionEnum
        adAddNew = 16778240
    End Enum

    Public Class [Property]
        Public Property Value As Object
    End Class
    Public Class Properties
        Private ReadOnly items As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(Index As Object) As [Property]
            Get
                Dim key As String = CStr(Index)
                If Not items.ContainsKey(key) Then items(key) = New [Property]
                Return items(key)
            End Get
        End Property
    End Class

    ''' <summary>A column of a recordset; its Value is that column in the current row.</summary>
    Public Class Field
        Private ReadOnly owner As Recordset
        Private ReadOnly ordinal As Integer

        Friend Sub New(owner As Recordset, ordinal As Integer)
            Me.owner = owner
            Me.ordinal = ordinal
        End Sub

        Public Property Value As Object
            Get
                Return owner.CurrentRow()(ordinal)
            End Get
            Set(value As Object)
                owner.CurrentRow()(ordinal) = value
                owner.changed.Add(ordinal)
            End Set
        End Property

        ' rs!Name assigned to a String or Short gives the field's value, as ADO's default property does.
        Public Shared Narrowing Operator CType(f As Field) As String
            Return CStr(f.Value)
        End Operator

        Public Shared Narrowing Operator CType(f As Field) As Short
            Return CShort(f.Value)
        End Operator
    End Class
    Public Class Fields
        Private ReadOnly owner As Recordset

        Friend Sub New(owner As Recordset)
            Me.owner = owner
        End Sub

        ''' <summary>By name, ignoring case, or by ordinal.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim i As Integer
                If TypeOf Index Is String Then
                    i = owner.names.FindIndex(Function(n) String.Equals(n, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Else
                    i = CInt(Index)
                End If
                If i < 0 OrElse i >= owner.names.Count Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
                Return New Field(owner, i)
            End Get
        End Property
    End Class
    Public Class Parameter
        Public Property Value As Object
    End Class
    Public Class Parameters
        Friend ReadOnly list As New List(Of Parameter)
        Public Sub Append(Obj As Object)
            list.Add(Obj)
        End Sub
    End Class

    Public Class Connection
        Private db As SqliteConnection

        Public Property Provider As String
        ''' <summary>"Data Source" names the file. The Jet password is not used: SQLite has none.</summary>
        Public ReadOnly Property Properties As New Properties

        ''' <summary>Opens the file named by Data Source; fails when there is no such file, and never makes one.</summary>
        Public Sub Open()
            Dim path As String = CStr(Properties("Data Source").Value)
            If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("Could not find file '" & path & "'.", path)
            Dim builder As New SqliteConnectionStringBuilder With {.DataSource = path, .FailIfMissing = True}
            db = New SqliteConnection(builder.ToString())
            db.Open()
        End Sub
        Public Sub Close()
            If db IsNot Nothing Then db.Dispose()
            db = Nothing
        End Sub
        Public Function Execute(CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Dim rs As New Recordset
            RecordsAffected = Run(rs, CommandText, Nothing)
            Return rs
        End Function

        ''' <summary>A transaction on this connection, as SQLite's BEGIN, COMMIT and ROLLBACK; each fails where
        ''' SQLite's does (a second BEGIN, or COMMIT and ROLLBACK with none begun).</summary>
        Public Function BeginTrans() As Integer
            Run(New Recordset, "BEGIN", Nothing)
            Return 1
        End Function
        Public Sub CommitTrans()
            Run(New Recordset, "COMMIT", Nothing)
        End Sub
        Public Sub RollbackTrans()
            Run(New Recordset, "ROLLBACK", Nothing)
        End Sub

        ''' <summary>Runs Jet SQL with values for its ? placeholders; the rows go into rs. Returns the rows changed.</summary>
        Friend Function Run(rs As Recordset, sql As String, values As IEnumerable) As Integer
            If db Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            sql = ToSqlite(sql)
            ' "select * from <table>" also fetches the rowid, so Update can find the row again.
            Dim star = Regex.Match(sql, "^\s*select\s+\*\s+from\s+(\w+)", RegexOptions.IgnoreCase)
            If star.Success Then sql = Regex.Replace(sql, "^\s*select\s+", "SELECT " & star.Groups(1).Value & ".rowid, ", RegexOptions.IgnoreCase)
            Using cmd = db.CreateCommand()
                cmd.CommandText = sql
                If values IsNot Nothing Then
                    For Each v In values
                        cmd.Parameters.Add(New SqliteParameter With {.Value = v})
                    Next
                End If
                Using reader = cmd.ExecuteReader()
                    rs.Load(Me, If(star.Success, star.Groups(1).Value, Nothing), reader)
                    Return reader.RecordsAffected
                End Using
            End Using
        End Function

        ''' <summary>Jet SQL to SQLite, outside quoted text: #date# in the culture's format, DELETE * FROM, the Yes
        ''' and No literals, and a number run into the next word (2021and).</summary>
        Friend Shared Function ToSqlite(sql As String) As String
            Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
            For i = 0 To parts.Length - 1 Step 2
                Dim s = Regex.Replace(parts(i), "#([^#]+)#", Function(m) "'" & Date.Parse(m.Groups(1).Value, CultureInfo.CurrentCulture).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
                s = Regex.Replace(s, "\bdelete\s+\*\s+from\b", "DELETE FROM", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\byes\b", "1", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\bno\b", "0", RegexOptions.IgnoreCase)
                parts(i) = Regex.Replace(s, "(?<![\w.])(\d+(?:\.\d+)?)(?=[a-z_])", "$1 ", RegexOptions.IgnoreCase)
            Next
            Return String.Concat(parts)
        End Function
    End Class

    Public Class Recordset
        Friend ReadOnly names As New List(Of String)
        Private ReadOnly rows As New List(Of Object())
        Private ReadOnly rowids As New List(Of Object)
        Friend ReadOnly changed As New HashSet(Of Integer)
        Private conn As Connection
        Private table As String
        Private position As Integer

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
            If TypeOf Source Is Command Then
                Dim cmd As Command = Source
                CType(If(ActiveConnection, cmd.ActiveConnection), Connection).Run(Me, cmd.CommandText, cmd.Values(Nothing))
            Else
                CType(ActiveConnection, Connection).Run(Me, CStr(Source), Nothing)
            End If
        End Sub

        ''' <summary>Keeps every row the reader gives. Columns without a name of their own (an unnamed sum(…))
        ''' are called Expr1000, Expr1001, … by their place, as Jet called them. Mono.Data.Sqlite gives BOOLEAN columns as
        ''' Booleans and binds True as 1, which SQL's true matches.</summary>
        Friend Sub Load(conn As Connection, table As String, reader As SqliteDataReader)
            Close()
            Me.conn = conn
            Me.table = table
            Dim first = If(table Is Nothing, 0, 1)
            For i = first To reader.FieldCount - 1
                Dim name = reader.GetName(i)
                names.Add(If(Regex.IsMatch(name, "^[a-z_]\w*$", RegexOptions.IgnoreCase), name, "Expr" & (1000 + i - first)))
            Next
            While reader.Read()
                Dim row(names.Count - 1) As Object
                For i = 0 To row.Length - 1
                    row(i) = reader.GetValue(i + first)
                Next
                rows.Add(row)
                rowids.Add(If(first = 1, reader.GetValue(0), Nothing))
            End While
        End Sub

        Friend Function CurrentRow() As Object()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Return rows(position)
        End Function

        Public ReadOnly Property EOF As Boolean
            Get
                Return position >= rows.Count
            End Get
        End Property
        Public Sub MoveNext()
            CurrentRow()
            position += 1
            changed.Clear()
        End Sub
        Public Sub Close()
            names.Clear()
            rows.Clear()
            rowids.Clear()
            changed.Clear()
            position = 0
        End Sub
        Public ReadOnly Property RecordCount As Integer
            Get
                Return rows.Count
            End Get
        End Property

        ''' <summary>A new, empty row becomes the current one; Update inserts it.</summary>
        Public Sub AddNew()
            rows.Add(Enumerable.Repeat(Of Object)(DBNull.Value, names.Count).ToArray())
            rowids.Add(Nothing)
            position = rows.Count - 1
            changed.Clear()
        End Sub

        ''' <summary>Writes the fields set since AddNew or the last move to the table: a new row gets only those
        ''' (the rest take their defaults), a row read from the table is changed in place.</summary>
        Public Sub Update()
            If changed.Count = 0 Then Return
            If table Is Nothing Then Throw New InvalidOperationException("The recordset cannot be updated.")
            Dim cols = changed.ToList()
            Dim values = cols.Select(Function(c) CurrentRow()(c)).ToList()
            Dim sql As String
            If rowids(position) Is Nothing Then
                sql = "INSERT INTO " & table & " (" & String.Join(", ", cols.Select(Function(c) names(c))) & ") VALUES (" & String.Join(", ", cols.Select(Function(c) "?")) & "); SELECT last_insert_rowid()"
            Else
                sql = "UPDATE " & table & " SET " & String.Join(", ", cols.Select(Function(c) names(c) & " = ?")) & " WHERE rowid = ?"
                values.Add(rowids(position))
            End If
            Dim result As New Recordset
            conn.Run(result, sql, values)
            If rowids(position) Is Nothing Then rowids(position) = result.rows(0)(0)
            changed.Clear()
        End Sub

        Public ReadOnly Property Fields As Fields
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property
    End Class
    Public Class RecordsetClass
        Inherits Recordset
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public Property CommandType As CommandTypeEnum
        Public ReadOnly Property Parameters As New Parameters
        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
            Return New Parameter With {.Value = Value}
        End Function
        ''' <summary>Runs CommandText; the ? placeholders take the values given here, in order, or else the appended
        ''' parameters' values.</summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Dim rs As New Recordset
            RecordsAffected = ActiveConnection.Run(rs, CommandText, Values(Parameters))
            Return rs
        End Function

        Friend Function Values(given As Object) As IEnumerable
            If given IsNot Nothing Then Return CType(given, IEnumerable)
            Return Me.Parameters.list.Select(Function(p) p.Value)
        End Function
    End Class
End Namespace
