' Loads a satellite's survey answers from several tables into one spreadsheet grid, checks them
' when the user saves, and writes them back. On load, GetTimeOperational, GetDurationOperational
' and GetAnnualFee fill their cells from tbl_Satellite_Time, tbl_Satellite_Duration and
' tbl_Satellite_Fee for the current year and capture ID, and then a tbl_Satellite_information
' query fills the remaining cells. Saving validates each question in screen order and calls
' DeleteRec for the three child tables. It then inserts fresh rows through the three Save routines
' and finally updates tbl_Satellite_Information with a parameterised command. The satellite number
' must be set through its property before the form loads, because every query keys on it, and a
' yellow Save button marks unsaved or rejected input between keystrokes, saves and navigation.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Public Class frmSatelliteInfo2
    ''' <summary>
    ''' Shared recordset reused by the three Get routines; each assigns a new Recordset before
    ''' opening its query, so the field only holds the most recent result.
    ''' </summary>
    Dim rs As ADODB.Recordset
    'Declare private variable for the property
    Dim m_EMISNumber As Double
    'Store values passed to this form containing the satellite name and number
    Dim vSatelliteNumber As Short
    Dim vSatelliteName As String
    Dim m_mode As String

    ''' <summary>
    ''' Builds the caption from the global year, institution type, EMIS number and capture ID, and
    ''' opens the shared connection. It then fills the grid: first the two header rows, then the
    ''' child-table answers, then the main satellite row.
    ''' </summary>
    Private Sub frmSatelliteInfo2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim rstSatellite As New ADODB.Recordset

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [SATELLITE INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        Call OpenCon()

        ' Rows 1 and 2 carry the EMIS number and page title for the printout; cmdPrintPage_Click
        ' unhides them only while PrintSheet runs, so they stay hidden on screen.
        gridTimes.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber)
        gridTimes.Row = 1
        gridTimes.RowHidden = True

        gridTimes.SetText(1, 2, "Satellite Information")
        gridTimes.Row = 2
        gridTimes.RowHidden = True
        'Retrieve time operational
        Call GetTimeOperational()

        'Retrieve duration operational
        Call GetDurationOperational()

        'Retrieve annual fees 
        Call GetAnnualFee()

        ' Puts the cursor on column 7, row 3, the first cell that cmdSave_Click validates
        ' (Question 1.22.1).
        gridTimes.SetActiveCell(7, 3)
        ' The Short satellite number is concatenated straight into the SQL; unlike the child-table
        ' queries, this one does not filter by year or capture ID.
        rstSatellite.Open("Select AdminComputer, " & _
        "InternetAccess, PedagogicalInternet," & _
        " PedagogicalComputer, ComputerCount," & _
        " Longitude, Latitude from tbl_Satellite_information where SatelliteNumber = " & vSatelliteNumber, cn)

        ' Each column is copied only when it is not DBNull, so a missing answer leaves its cell
        ' unchanged. The cells written here must match the GetText coordinates in cmdSave_Click:
        ' (7,3) and (7,4) for 1.22, (8,11) to (8,13) for 1.25, and (6,21) and (6,22) for 1.27.
        If Not rstSatellite.EOF Then
            If Not IsDBNull(rstSatellite.Fields("InternetAccess").Value) Then
                gridTimes.SetText(7, 3, rstSatellite.Fields("InternetAccess").Value)
            End If
            If Not IsDBNull(rstSatellite.Fields("PedagogicalInternet").Value) Then
                gridTimes.SetText(7, 4, rstSatellite.Fields("PedagogicalInternet").Value)
            End If

            If Not IsDBNull(rstSatellite.Fields("AdminComputer").Value) Then
                gridTimes.SetText(8, 11, rstSatellite.Fields("AdminComputer").Value)
            End If
            If Not IsDBNull(rstSatellite.Fields("PedagogicalComputer").Value) Then
                gridTimes.SetText(8, 12, rstSatellite.Fields("PedagogicalComputer").Value)
            End If
            If Not IsDBNull(rstSatellite.Fields("ComputerCount").Value) Then
                gridTimes.SetText(8, 13, rstSatellite.Fields("ComputerCount").Value)
            End If
            If Not IsDBNull(rstSatellite.Fields("Longitude").Value) Then
                gridTimes.SetText(6, 21, rstSatellite.Fields("Longitude").Value)
            End If
            If Not IsDBNull(rstSatellite.Fields("Latitude").Value) Then
                gridTimes.SetText(6, 22, rstSatellite.Fields("Latitude").Value)
            End If
        End If

        rstSatellite.Close()
    End Sub

    ''' <summary>
    ''' Releases the shared connection when the form closes; if the global closeApplicationFlag is
    ''' set, closing this form also ends the whole application.
    ''' </summary>
    Private Sub frmSatelliteInfo2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call CloseCon()
        If closeApplicationFlag = True Then
            Application.Exit()
        End If
    End Sub

    'Declare property procedure to retrieve property
    Public Property SatelliteName() As String
        Get
            SatelliteName = vSatelliteName
        End Get
        'Declare property procedure to store property
        Set(ByVal Value As String)
            vSatelliteName = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form loads, since the Load handler, the Get routines and every
    ''' save statement key on this number.
    ''' </summary>
    Public Property SatelliteNumber() As Short
        Get
            SatelliteNumber = vSatelliteNumber
        End Get
        'Declare property procedure to store property
        Set(ByVal Value As Short)
            vSatelliteNumber = Value
        End Set
    End Property

    'Declare property procedure
    Public WriteOnly Property EmisNumber() As Double
        Set(ByVal Value As Double)
            m_EMISNumber = Value
        End Set
    End Property
    'Declare property procedure
    Public WriteOnly Property FormMode() As String
        Set(ByVal Value As String)
            m_mode = Value
        End Set
    End Property

    ''' <summary>
    ''' Checks the questions in screen order and stops at the first failure: each failure shows a
    ''' message, turns Save yellow and exits before any database write. Only after every check
    ''' passes are the child tables handled and the main row updated. An exception from any step,
    ''' including one rethrown or raised by the Save routines, lands in the Catch, which leaves the
    ''' button yellow.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim msg As String
        Try
            Dim vAdminComputer As Object
            Dim vPedagogicalComputer As Object
            Dim vInternetAccess As Object
            Dim vPedagogicalInternet As Object
            Dim vComputerCount As Object
            Dim vLongitude As Object
            Dim vLatitude As Object

            'Initialize variables
            vInternetAccess = Nothing 'Question 1.22.1
            vPedagogicalInternet = Nothing 'Question 1.22.2

            vAdminComputer = Nothing 'Question 1.25.1
            vPedagogicalComputer = Nothing 'Question 1.25.2
            vComputerCount = Nothing 'Question 1.25.3

            vLongitude = Nothing 'Question 1.27
            vLatitude = Nothing 'Question 1.27

            '1.22.1 Has Internet Access for Administration - Check if it is filled
            Call gridTimes.GetText(7, 3, vInternetAccess)
            ' Each answer gets two tests: Nothing means the cell gave back no value, and Val
            ' returning 0 rejects blanks, text with no leading digits and an explicit 0. For
            ' example, "2" passes, while "0" or "yes" does not.
            If vInternetAccess Is Nothing Then
                msg = "You must complete Question 1.22.1 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            Else
                If Val(vInternetAccess) = 0 Then
                    msg = "You must complete Question 1.22.1 to continue."
                    Call UserMessage(msg)
                    cmdSave.BackColor = System.Drawing.Color.Yellow
                    Exit Sub
                End If
            End If

            '1.22.2 Has Intenet Access for Pedagogical - Check if it is filled
            Call gridTimes.GetText(7, 4, vPedagogicalInternet)
            If vPedagogicalInternet Is Nothing Then
                msg = "You must complete Question 1.22.2 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            Else
                If Val(vPedagogicalInternet) = 0 Then
                    msg = "You must complete Question 1.22.2 to continue."
                    Call UserMessage(msg)
                    cmdSave.BackColor = System.Drawing.Color.Yellow
                    Exit Sub
                End If
            End If
            '1.23.1 - 1.23.3
            Dim vProvides As Object = Nothing
            Call gridTimes.GetText(4, 6, vProvides)
            Dim vSupports As Object = Nothing
            Call gridTimes.GetText(7, 6, vSupports)
            Dim vSatelliteAccess As Object = Nothing
            Call gridTimes.GetText(10, 6, vSatelliteAccess)

            ' Question 1.23 only needs the three cells to return something; unlike 1.22, 1.24 and
            ' 1.25, a value of 0 is accepted here.
            If vProvides Is Nothing Or vSupports Is Nothing Or vSatelliteAccess Is Nothing Then
                msg = "You must complete all questions in Question 1.23 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            End If

            '1.24.1 - 1.24.2 
            Dim vHoursOperational As Object = Nothing
            Call gridTimes.GetText(8, 8, vHoursOperational)
            Dim vDaysOperational As Object = Nothing
            Call gridTimes.GetText(8, 9, vDaysOperational)

            ' Both duration cells must return a value, and both must be non-zero for the save to
            ' continue.
            If vDaysOperational Is Nothing Or vHoursOperational Is Nothing Then
                msg = "You must complete all questions in Question 1.24 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            Else
                'Check if there is data
                If Val(vDaysOperational) = 0 Or Val(vHoursOperational) = 0 Then
                    msg = "You must complete all questions in Question 1.24 to continue."
                    Call UserMessage(msg)
                    cmdSave.BackColor = System.Drawing.Color.Yellow
                    Exit Sub
                End If

            End If

            'Question 1.25.1
            Call gridTimes.GetText(8, 11, vAdminComputer)
            If vAdminComputer Is Nothing Then
                msg = "You must complete Question 1.25.1 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub

            Else
                'Check if there is data
                If Val(vAdminComputer) = 0 Then
                    msg = "You must complete Question 1.25.1 to continue."
                    Call UserMessage(msg)
                    cmdSave.BackColor = System.Drawing.Color.Yellow
                    Exit Sub

                End If
            End If
            'Question 1.25.2
            Call gridTimes.GetText(8, 12, vPedagogicalComputer)
            If vPedagogicalComputer Is Nothing Then
                msg = "You must complete Question 1.25.2 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub

            Else
                'Check if there is data
                If Val(vPedagogicalComputer) = 0 Then
                    msg = "You must complete Question 1.25.2 to continue."
                    Call UserMessage(msg)
                    cmdSave.BackColor = System.Drawing.Color.Yellow
                    Exit Sub

                End If
            End If
            'Question 1.25.3
            Call gridTimes.GetText(8, 13, vComputerCount)
            'Only require this field to be filled if School option was selected for 1.25.2
            If vPedagogicalComputer = 1 Then
                If vComputerCount Is Nothing Then
                    msg = "You must complete Question 1.25.3 to continue."
                    Call UserMessage(msg)
                    cmdSave.BackColor = System.Drawing.Color.Yellow
                    Exit Sub
                Else
                    'Check if there is data
                    If Val(vComputerCount) = 0 Then
                        msg = "You must complete Question 1.25.3 to continue."
                        Call UserMessage(msg)
                        cmdSave.BackColor = System.Drawing.Color.Yellow
                        Exit Sub

                    End If
                End If
            Else
                'clear variable since nothing is required.
                vComputerCount = 0
            End If

            'Question 1.27

            Call gridTimes.GetText(6, 21, vLongitude)
            Call gridTimes.GetText(6, 22, vLatitude)
            If vLongitude Is Nothing Or vLatitude Is Nothing Then
                msg = "You must complete all questions in Question 1.27 to continue."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            End If

            'Check if datatype is correct
            If (vLongitude <= 15.999999) Or (vLongitude > 33.0) Then
                msg = "Longitude value must be between 16 and 33."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            End If

            ' Latitude bounds are effectively inclusive at -35 and -22: -35.0 and -22.0 pass,
            ' while -35.5 and -21.5 fail.
            If (vLatitude <= -35.000001) Or (vLatitude >= -21.999999) Then
                msg = "Latitude value must be between -35 and -22."
                Call UserMessage(msg)
                cmdSave.BackColor = System.Drawing.Color.Yellow
                Exit Sub
            End If

            'Now that validation has been passed store the answers in the database
            Dim strTableName As String
            Dim shtLevel As Short
            Dim strkeyValue As String

            'Remove records from table tbl_Satellite_Duration
            strTableName = "tbl_Satellite_Duration"
            shtLevel = 15
            strkeyValue = Val(vSatelliteNumber)
            Call DeleteRec(strTableName, shtLevel, strkeyValue)

            '  Remove records from table tbl_Satellite_Time
            strkeyValue = "tbl_Satellite_Time"
            shtLevel = 15
            strTableName = Val(vSatelliteNumber)
            Call DeleteRec(strkeyValue, shtLevel, strTableName)

            '  Remove records from table tbl_Satellite_Fee
            strTableName = "tbl_Satellite_Fee"
            shtLevel = 15
            strkeyValue = Val(vSatelliteNumber)
            Call DeleteRec(strTableName, shtLevel, strkeyValue)

            'Save time operational info
            Call SaveTimeOperational()

            'Save Duration by days and hours
            Call SaveDurationOperational()
            'Save fees
            Call SaveAnnualFees()
            'Store info gathered
            Dim cmdUpdate As New ADODB.Command
            ' ADODB binds these parameters by position, so the Append order must match the order
            ' of the question marks in the SQL. An UPDATE changes nothing when no row has this
            ' SatelliteNumber.
            cmdUpdate.ActiveConnection = cn
            cmdUpdate.CommandText = "Update tbl_Satellite_Information set AdminComputer = ?, InternetAccess = ?, PedagogicalInternet = ?, PedagogicalComputer = ?, ComputerCount = ?, Longitude = ?, Latitude = ? where SatelliteNumber = ?"
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("AdminComputer", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vAdminComputer)))
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("InternetAccess", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vInternetAccess)))
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("PedagogicalInternet", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vPedagogicalInternet)))
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("PedagogicalComputer", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vPedagogicalComputer)))
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("ComputerCount", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vComputerCount)))
            ' Val only reads a period as the decimal point, so commas are swapped first: "28,5"
            ' becomes "28.5" and stores 28.5 rather than 28.
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("Longitude", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vLongitude.ToString.Replace(",", "."))))
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("Latitude", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, , Val(vLatitude.ToString.Replace(",", "."))))
            cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("SatelliteNumber", DataTypeEnum.adSmallInt, ParameterDirectionEnum.adParamInput, , vSatelliteNumber))
            cmdUpdate.Execute()
            ' Only reached after every insert and the update ran without an exception, so the
            ' normal color signals that the page is saved.
            cmdSave.BackColor = SystemColors.Control

        Catch ex As Exception
            cmdSave.BackColor = System.Drawing.Color.Yellow
            Call ErrorMessage("frmSatelliteInfo2", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Navigation first goes through CheckSaveButton with the Save button and this form; a False
    ''' result keeps the user on this page.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If CheckSaveButton(cmdSave, Me) = False Then 'If value is 0 or you selected no do not save data
            Exit Sub
        End If

        ' Comparing a Short to Nothing tests for 0, so a satellite number of 0 also blocks going
        ' back.
        If vSatelliteNumber = Nothing Then 'Program has not been loaded yet so don't go back
            Exit Sub
        End If

        ' The shared connection is closed before the first page is shown and this form is
        ' disposed; the first page receives the satellite number, name, Edit mode and the global
        ' EMIS number through its properties.
        Call CloseCon()
        'Display the first page of the satellite information
        With frmSatelliteInfo1
            .SatelliteNumber = vSatelliteNumber
            .SatelliteName = vSatelliteName
            .FormMode = "Edit"
            .EmisNumber = gEmisnumber
            .Show()
        End With
        'Close the current form
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Unlike cmdPrevious_Click, this path opens the shared connection before asking the selection
    ''' form to list satellites, then disposes this form.
    ''' </summary>
    Private Sub cmdMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMenu.Click
        If CheckSaveButton(cmdSave, Me) = False Then Exit Sub 'If value is 0 or you selected no do not save data

        With frmSelectSatellite
            Call OpenCon()
            .GetSatellites()
            .Show()
        End With

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The print dialog only decides whether to print: on OK, the hidden header rows are shown
    ''' while PrintSheet runs and hidden again afterwards, and Cancel returns without printing.
    ''' </summary>
    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim dlgRes As DialogResult
        Try
            Dim doc As New System.Drawing.Printing.PrintDocument
            Dim pDialog As New PrintDialog

            pDialog.Document = doc
            dlgRes = pDialog.ShowDialog()
            If dlgRes = DialogResult.OK Then
                gridTimes.Row = 1
                gridTimes.RowHidden = False

                gridTimes.Row = 2
                gridTimes.RowHidden = False

                gridTimes.PrintSheet()

                gridTimes.Row = 1
                gridTimes.RowHidden = True

                gridTimes.Row = 2
                gridTimes.RowHidden = True
            ElseIf dlgRes = DialogResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo2", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Each fee row's LevelCD picks the grid row as LevelCD + 1 in column 17, the inverse of
    ''' SaveAnnualFees; for example, LevelCD 3 lands in row 4. Errors are reported and swallowed, so
    ''' loading carries on.
    ''' </summary>
    Private Sub GetAnnualFee()
        'Get the cost for literacy, language and data processing
        Dim i As Short

        Try
            Dim strSQL As String
            rs = New ADODB.Recordset

            strSQL = "SELECT * FROM tbl_Satellite_Fee where SatelliteNumber =" & vSatelliteNumber & " and DataYear =" & gYear & " and captureCD = " & gcaptureCD

            rs.Open(strSQL, cn)
            Do While Not rs.EOF
                'Get the cost for literacy, language and data processing
                i = rs.Fields("LevelCD").Value + 1
                With gridTimes
                    .SetText(i, 17, rs.Fields("Fee").Value.ToString)
                End With
                rs.MoveNext()
            Loop
            rs.Close()


        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo2", Err.Description, "Get Annual Fee Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Walks grid rows 2 to 11 of column 17 and inserts one tbl_Satellite_Fee row per non-blank
    ''' cell, with LevelCD set to the row minus 1 (row 2 becomes LevelCD 1, row 11 becomes LevelCD
    ''' 10). A cell left as Nothing is skipped, because Trim of Nothing gives an empty string. There
    ''' is no Try here, so a failing insert propagates to cmdSave_Click before the main update runs.
    ''' </summary>
    Private Sub SaveAnnualFees()
        Dim optionSelected As Boolean
        optionSelected = False
        Dim vFee As Object
        'Determine total fees
        Dim vFeeTotal As Integer = 0
        For i As Short = 2 To 11
            vFee = Nothing
            Call gridTimes.GetText(i, 17, vFee)
            vFeeTotal = vFeeTotal + Val(vFee)
            'See if you delete the existing fees and replace it with the record displayed

            If Trim(vFee) <> "" Then
                Dim currentRow = i - 1
                optionSelected = True
                ' The fee is sent as a quoted string passed through safesql, while the satellite,
                ' capture, province, level and year values are concatenated directly.
                cn.Execute("INSERT INTO tbl_Satellite_Fee" & "(SatelliteNumber,CaptureCD,ProvinceCD,LevelCD,Fee,DataYear)" & "VALUES (" & vSatelliteNumber & "," & gcaptureCD & "," & gProvCD & "," & currentRow & ",'" & safesql(CStr(vFee)) & "'," & gYear & ")")
            End If
        Next

        cmdSave.BackColor = SystemColors.Control
        ' Logs the write with the global user, user code, table name and EMIS number.
        Call SaveLogData(g_user, g_usercode, _
       "tbl_Satellite_Fee", gEmisnumber, VB.DateAndTime.Now)
    End Sub

    ''' <summary>
    ''' Only the first matching row is read: DaysOperational goes to cell (8,8) and HoursOperational
    ''' to (8,9). Errors are reported and swallowed so that loading continues.
    ''' </summary>
    Private Sub GetDurationOperational()
        Try
            Dim strSQL As String
            rs = New ADODB.Recordset

            strSQL = "SELECT * FROM tbl_Satellite_Duration where SatelliteNumber =" & vSatelliteNumber & " and DataYear =" & gYear & " and captureCD = " & gcaptureCD

            rs.Open(strSQL, cn)
            If Not rs.EOF Then
                gridTimes.SetText(8, 8, rs.Fields("DaysOperational").Value)
                gridTimes.SetText(8, 9, rs.Fields("HoursOperational").Value)
            End If

            rs.Close()

        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo2", Err.Description, "GetTimeOperational Routine", Err.Number)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Cell (8,8) is read into vHoursOperational and inserted into the DaysOperational column, and
    ''' (8,9) goes into HoursOperational. The columns therefore round-trip with the cells that
    ''' GetDurationOperational fills, whatever the local names say. There is no Try, so errors reach
    ''' cmdSave_Click.
    ''' </summary>
    Private Sub SaveDurationOperational()
        Dim vHoursOperational As Object = Nothing
        Dim vDaysOperational As Object = Nothing
        Call gridTimes.GetText(8, 8, vHoursOperational)
        Call gridTimes.GetText(8, 9, vDaysOperational)

        cn.Execute("INSERT INTO tbl_Satellite_Duration" & "(SatelliteNumber,CaptureCD,ProvinceCD,DaysOperational,HoursOperational,DataYear)" & "VALUES (" & vSatelliteNumber & "," & gcaptureCD & "," & gProvCD & "," & Val(vHoursOperational) & ",'" & safesql(CStr(vDaysOperational)) & "'," & gYear & ")")

        ' Logs against the satellite number, whereas the fee and time routines log against the
        ' global EMIS number.
        Call SaveLogData(g_user, g_usercode, _
        "tbl_Satellite_Duration", Val(vSatelliteNumber), VB.DateAndTime.Now)

    End Sub

    ''' <summary>
    ''' Maps each TimeOperationalCD to a fixed grid row in column 6: code 1 goes to row 4, code 2 to
    ''' row 7 and code 3 to row 10. These are the same cells that cmdSave_Click checks for Question
    ''' 1.23 and that SaveTimeOperational writes back.
    ''' </summary>
    Private Sub GetTimeOperational()
        Dim i As Short

        Try

            Dim strSQL As String
            rs = New ADODB.Recordset

            strSQL = "SELECT * FROM tbl_Satellite_Time where SatelliteNumber =" & vSatelliteNumber & "  and DataYear =" & gYear & " and captureCD = " & gcaptureCD
            rs.Open(strSQL, cn)

            Do While Not rs.EOF
                'Set row based on value
                Select Case rs.Fields("TimeOperationalCD").Value
                    Case 1
                        'Provides
                        i = 4
                    Case 2
                        'Supports
                        i = 7
                    Case 3
                        'Accesses
                        i = 10
                End Select

                With gridTimes
                    .SetText(i, 6, rs.Fields("answer").Value)

                End With

                rs.MoveNext()
            Loop
            rs.Close()

        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo1", Err.Description, "GetTimeOperational Routine", Err.Number)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Always inserts three rows, codes 1 to 3, one per cell, and Val turns an empty or non-numeric
    ''' answer into 0. On error it reports and rethrows, so the error is reported again by
    ''' cmdSave_Click, which stops before the duration, fee and main-row writes.
    ''' </summary>
    Private Sub SaveTimeOperational()
        Try
            Dim vProvidesSatellite As Object = Nothing
            Dim vSupportsSatellite As Object = Nothing
            Dim vAccessesSatellite As Object = Nothing

            Call gridTimes.GetText(4, 6, vProvidesSatellite)
            Call gridTimes.GetText(7, 6, vSupportsSatellite)
            Call gridTimes.GetText(10, 6, vAccessesSatellite)

            cn.Execute("INSERT INTO tbl_Satellite_Time" & "(SatelliteNumber,CaptureCD,ProvinceCD,TimeOperationalCD,Answer,DataYear)" & "VALUES (" & vSatelliteNumber & "," & gcaptureCD & "," & gProvCD & ",1," & Val(vProvidesSatellite) & "," & gYear & ")")
            cn.Execute("INSERT INTO tbl_Satellite_Time" & "(SatelliteNumber,CaptureCD,ProvinceCD,TimeOperationalCD,Answer,DataYear)" & "VALUES (" & vSatelliteNumber & "," & gcaptureCD & "," & gProvCD & ",2," & Val(vSupportsSatellite) & "," & gYear & ")")
            cn.Execute("INSERT INTO tbl_Satellite_Time" & "(SatelliteNumber,CaptureCD,ProvinceCD,TimeOperationalCD,Answer,DataYear)" & "VALUES (" & vSatelliteNumber & "," & gcaptureCD & "," & gProvCD & ",3," & Val(vAccessesSatellite) & "," & gYear & ")")

            Call SaveLogData(g_user, g_usercode, _
           "tbl_Satellite_Time", gEmisnumber, VB.DateAndTime.Now)

        Catch ex As Exception
            Call ErrorMessage("frmSatelliteInfo1", Err.Description, "SaveSatelliteInfo Routine", Err.Number)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Any key press in the grid marks pending changes by turning Save yellow, and only a completed
    ''' cmdSave_Click restores the normal color.
    ''' </summary>
    Private Sub gridTimes_KeyPressEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridTimes.KeyPressEvent
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub

End Class
