''' <summary>
''' Lists the satellite centres stored under the current main centre's EMIS number in a grid and
''' sends the user on to add, edit, delete, print or move to another screen. Load opens the shared
''' connection and fills the grid through GetSatellites, which runs again after each delete to
''' refresh the list. Add and edit pass a satellite number, name, EMIS number and mode string to
''' frmSatelliteInfo1 before showing it. Navigation buttons clear closeApplicationFlag before
''' disposing this form, and FormClosing ends the application whenever the flag is still set.
''' </summary>
Public Class frmSelectSatellite

    ''' <summary>
    ''' Shared recordset: GetSatellites, testSatelliteName and getSatelliteNumber each replace it
    ''' with a new one before opening a query.
    ''' </summary>
    Dim rs As ADODB.Recordset
    Dim vcol As Integer
    Dim vSchoolCode As Double
    Dim VSchoolName As String
    Dim vProv As Integer
    Dim vSatelliteName As String
    ''' <summary>
    ''' Held as a String because it takes the raw grid cell text, which can be blank when an empty
    ''' row is selected.
    ''' </summary>
    Dim vSatelliteNumber As String

    Private m_EMISNumber As Double

    Dim gridcol As Integer
    Dim gridrow As Integer
    Dim GridTxt

    Dim m_mode As String

    Public Sub frmSelectSatellite_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With the flag set, closing this window ends the application unless a navigation handler
        ' clears the flag first.
        closeApplicationFlag = True
        Me.Text = CStr(gYear) & " " & gInstType & " Annual Survey" & " " & "[SATELLITE LIST]" & " " & "- (Emis Number" & " " & "=" & " " & gEmisnumber & "," & "  CaptureID" & " " & "=" & " " & CStr(gcaptureCD) & ")"

        OpenCon()

        'Load Satellite Details
        GetSatellites()
    End Sub

    Private Sub frmSelectSatellite_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosed
        CloseCon()
    End Sub

    Private Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNew.Click

        vSatelliteName = InputBox("Please enter the name of the satellite.")
        ' InputBox returns an empty string on Cancel, so cancelling ends up here, as does a name
        ' made only of spaces.
        If String.IsNullOrEmpty(vSatelliteName.Trim) Then
            UserMessage("You must enter a satellite name to continue.")
            Exit Sub
        Else
            ' A new name opens the info form in New mode with number 0. A name already recorded
            ' under this centre opens that record in Edit mode instead.
            If testSatelliteName(vSatelliteName) = False Then
                With frmSatelliteInfo1
                    .SatelliteNumber = 0
                    .SatelliteName = vSatelliteName
                    .EmisNumber = gEmisnumber
                    .FormMode = "New"
                    frmSatelliteInfo1.Show()
                    Dispose()
                End With
            Else
                With frmSatelliteInfo1
                    .SatelliteName = vSatelliteName
                    ' No OpenCon call is made here, so the lookup relies on the connection
                    ' testSatelliteName has just opened.
                    .SatelliteNumber = getSatelliteNumber(vSatelliteName)

                    .EmisNumber = gEmisnumber
                    .FormMode = "Edit"
                    frmSatelliteInfo1.Show()
                    Dispose()
                End With
            End If

        End If
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim activeRow, i As Short
        Dim snum, sname

        snum = Nothing
        sname = Nothing

        i = 0

        activeRow = gridSatellite.ActiveRow

        ' Column 1 holds the satellite number and column 2 the name, the layout GetSatellites
        ' writes.
        gridSatellite.GetText(1, activeRow, snum)
        gridSatellite.GetText(2, activeRow, sname)

        vSatelliteNumber = snum
        vSatelliteName = sname
        ' A blank cell is turned into "0" so the numeric test below treats it as no selection. For
        ' example, "" becomes "0", which equals 0, and the user is prompted.
        If TypeOf vSatelliteNumber Is String Then
            If vSatelliteNumber = "" Then
                vSatelliteNumber = 0
            End If
        End If

        If vSatelliteNumber = 0 Then
            UserMessage("Please select a Satellite to continue.")
            Exit Sub
        Else
            ' This form is not disposed on this path, so it stays open behind the info form.
            CloseCon()
            With frmSatelliteInfo1
                .SatelliteNumber = vSatelliteNumber
                .SatelliteName = vSatelliteName
                .FormMode = "Edit"
                .EmisNumber = gEmisnumber
                .Show()
            End With
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim activeRow As Short
            Dim snum, sname, s

            snum = Nothing
            sname = Nothing

            activeRow = gridSatellite.ActiveRow


            gridSatellite.GetText(1, activeRow, snum)
            gridSatellite.GetText(2, activeRow, sname)


            vSatelliteNumber = snum

            ' Only an empty number cell counts as no selection here. The name is read only after
            ' that check passes.
            If vSatelliteNumber = "" Then
                s = "Please select a Satellite to remove."
                UserMessage(s)
                Exit Sub
            Else
                vSatelliteName = sname
                s = "This action will remove " & vSatelliteName & " from this centre. Are you sure you want to continue?"

                If UserQuestion(s) = False Then Exit Sub

                OpenCon()
                ' Val turns the cell text into a number before it is joined into the SQL. The row
                ' is removed by SatelliteNumber alone.
                cn.Execute("delete from tbl_Satellite_information where SatelliteNumber = " & Val(vSatelliteNumber))
                CloseCon()
                ' The buttons are disabled first because GetSatellites enables them again only if
                ' at least one satellite remains.
                cmdEdit.Enabled = False
                cmdDelete.Enabled = False
                GetSatellites()
                Exit Sub
            End If
        Catch ex As Exception
            Dim msg As String
            msg = "frmSelectSatellite"
            ErrorMessage(msg, Err.Description, "Load Satellites Routine", Err.Number)
        End Try

    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

        closeApplicationFlag = False
        frmSelectEducator.Show()
        Dispose()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click

        Dim PrinterObj As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim printerIsSelected As System.Windows.Forms.DialogResult
        Try
            Dim pDoc As New System.Drawing.Printing.PrintDocument
            With New System.Windows.Forms.PrintDialog
                .Document = pDoc
                ' When the dialog returns OK, the grid prints itself through PrintSheet. Any other
                ' result leaves without printing.
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    gridSatellite.PrintSheet()
                Else
                    If printerIsSelected = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
                End If
            End With
        Catch ex As Exception
            Dim msg As String
            msg = "frmSelectSatellite"
            ErrorMessage(msg, Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        ' Clearing the flag stops FormClosing from ending the application while control returns to
        ' school selection.
        closeApplicationFlag = False
        frmSelectSchool.Show()
        Me.Dispose()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Dim myfrmHelp As New frmHelp
        With myfrmHelp
            .FormSource = "SelectSatellite"
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Fills the grid from row 1 down, with the number in column 1 and the name in column 2, and
    ''' shows the row count in txtNumber. For example, three satellites fill rows 1 to 3 and
    ''' txtNumber shows "3".
    ''' </summary>
    Sub GetSatellites()
        Try
            OpenCon()
            ' Columns 1 to 3 of rows 1 to 100 are cleared first so that deleted satellites
            ' disappear. Rows past 100 are not touched.
            gridSatellite.ClearRange(1, 1, 3, 100, True)

            Dim SatName, Satnumb
            Dim gridrow As Integer = 1
            rs = New ADODB.Recordset

            ' A static cursor makes RecordCount return the real number of rows rather than -1.
            rs.Open("Select SatelliteNumber, Satellite_Name  from tbl_Satellite_Information where MainCentreNumber = " & gEmisnumber, cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            txtNumber.Text = rs.RecordCount.ToString


            While Not rs.EOF

                ' These are enabled inside the loop, so they turn on only when the query returns
                ' at least one row.
                cmdEdit.Enabled = True

                cmdDelete.Enabled = True

                Satnumb = rs.Fields("SatelliteNumber").Value
                SatName = rs.Fields("Satellite_Name").Value
                gridSatellite.SetText(1, gridrow, Satnumb)
                gridSatellite.SetText(2, gridrow, SatName)
                gridSatellite.Row = gridrow
                ' Each filled row is made visible as it is written.
                gridSatellite.RowHidden = False
                rs.MoveNext()
                gridrow = gridrow + 1

            End While

            rs.Close()

        Catch ex As Exception
            Dim msg As String
            msg = "frmSelectSatellite"
            ErrorMessage(msg, Err.Description, "Load Satellites Routine", Err.Number)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the clicked row's name and number into the form fields used by the edit and delete
    ''' paths.
    ''' </summary>
    Private Sub gridSatellite_Click(ByVal Col As Long, ByVal Row As Long)
        Dim sname, snum

        gridSatellite.GetText(2, Row, vSatelliteName)
        gridSatellite.GetText(1, Row, vSatelliteNumber)

    End Sub

    ''' <summary>
    ''' Returns True when a satellite with exactly this name already exists under the current EMIS
    ''' number.
    ''' </summary>
    Private Function testSatelliteName(ByVal VedName As String) As Boolean
        testSatelliteName = False

        rs = New ADODB.Recordset
        OpenCon()
        ' Doubling single quotes keeps a name with an apostrophe inside the SQL string literal.
        ' The -1 arguments leave the cursor and lock types unspecified.
        rs.Open("select Satellite_Name from tbl_Satellite_information where Satellite_Name = '" & Replace(VedName, "'", "''") & "' and MainCentreNumber = " & gEmisnumber, cn, -1, -1)

        If rs.EOF = False Then
            testSatelliteName = True
        End If
        rs.Close()
    End Function

    ''' <summary>
    ''' Returns the number of the first row matching the name under this centre, or 0 when there is
    ''' none.
    ''' </summary>
    Private Function getSatelliteNumber(ByVal VedName As String) As Integer
        rs = New ADODB.Recordset

        rs.Open("select SatelliteNumber from tbl_Satellite_information where Satellite_Name = '" & Replace(VedName, "'", "''") & "' and MainCentreNumber = " & gEmisnumber, cn, -1, -1)

        If rs.EOF = False Then
            getSatelliteNumber = Convert.ToInt32(rs.Fields("SatelliteNumber").Value)
        Else
            getSatelliteNumber = 0
        End If
        rs.Close()
    End Function
    Private Sub frmSelectSatellite_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The flag is reset before Application.Exit, which raises FormClosing on open forms again,
        ' so this branch does not run a second time.
        If closeApplicationFlag = True Then
            closeApplicationFlag = False
            Application.Exit()
        End If
    End Sub
End Class
