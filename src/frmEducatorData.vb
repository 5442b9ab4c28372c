' Captures one staff member's survey details in a spreadsheet grid. On load it reads the member's
' stored record and training rows into fixed grid cells. On save it validates those cells, writes
' the record to tbl_educator_information and replaces the member's rows in tbl_Educator_Training.
' The caller sets EducatorId, FormMode and EmisNumber before the form loads, because Load reads
' them. FormMode "Edit" loads the existing row and makes saves update it; any other mode inserts a
' row and then switches to "Edit". Keystrokes in the grid turn the save button yellow, and a load
' of an existing record or a save sets it back.
Imports ADODB
Imports Microsoft.VisualBasic.PowerPacks
Imports VB = Microsoft.VisualBasic
Imports System.Math

Public Class frmEducatorData
    ''' <summary>
    ''' Recordset used by SaveEducatorInformation; GetEducatorInformation and GetTraining declare
    ''' their own local rs that hides this one.
    ''' </summary>
    Dim rs As ADODB.Recordset
    ''' <summary>
    ''' Set through EmisNumber and written to the Natemis column on save, while captions, training
    ''' rows and log entries use the global gEmisnumber instead.
    ''' </summary>
    Dim m_EMISNumber As Double
    ''' <summary>
    ''' ID number of the staff member, set through EducatorId; it is the key for both tables and is
    ''' checked as a South African ID when citizenship is 1.
    ''' </summary>
    Dim Vedid As String
    Dim gridcol As Short
    Dim gridrow As Short
    Dim GridTxt
    ''' <summary>
    ''' "Edit" means a row for Vedid already exists, so Load fills the grid and a save updates
    ''' instead of inserting; any other value starts a new member.
    ''' </summary>
    Dim m_mode As String
    Dim newid

    Private Sub frmEducatorData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centres the form on the primary screen's working area, e.g. a 1366-wide area and a
        ' 900-wide form give Left = (1366 - 900) / 2 = 233.
        Me.Left = CInt((Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
        Me.Top = CInt((Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)
        'Set up the screen caption
        If IsCET() = True Then
            ' The caption and the legend for question 3.2 in cell (1,4) depend on IsCET, matching
            ' the category rules cmdSave_Click enforces for cell (9,4).
            Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STAFF DETAILS - Community Education and Training College] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
            gridgeneral.SetText(1, 4, "3.2 Staff member category [2=Management staff; 3=Support staff]")
        Else
            Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STAFF DETAILS - Community Learning Centre] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"
            gridgeneral.SetText(1, 4, "3.2 Staff member category [1=Lecturer staff; 3=Support staff]")
        End If
        ' The connection must be open before getEducatorData and GetTraining run their queries
        ' below.
        OpenCon()

        gridgeneral.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber & "")
        gridgeneral.SetText(1, 2, "STAFF DETAILS")

        ' In Edit mode the stored record and training rows are loaded, and Lock is set with the
        ' grid positioned on row 11, where the ID number cells are.
        If m_mode = "Edit" Then
            getEducatorData(Vedid)
            GetTraining(Vedid)
            gridgeneral.Row = 11
            gridgeneral.Lock = True
        Else
            ' For a new member the ID is copied into both ID cells, (2,11) and (5,11), because the
            ' citizen and non-citizen answers use different cells.
            gridgeneral.SetText(2, 11, Vedid)
            gridgeneral.SetText(5, 11, Vedid)
            ' A 13-character numeric ID yields a date of birth from its first six digits, always
            ' with the century 19: "7203149999999" gives "1972/03/14"; any other ID leaves the
            ' cell empty.
            If IsNumeric(Vedid) And Vedid.Length = 13 Then
                gridgeneral.SetText(2, 13, "19" & Vedid.Substring(0, 2) & "/" & Vedid.Substring(2, 2) & "/" & Vedid.Substring(4, 2))
            Else
                gridgeneral.SetText(2, 13, "")
            End If
        End If

        ' Rows 1 and 2 carry the EMIS number and heading for printouts, so they stay hidden on
        ' screen and cmdPrintPage_Click shows them only while printing.
        gridgeneral.Row = 1
        gridgeneral.RowHidden = True
        gridgeneral.Row = 2
        gridgeneral.RowHidden = True

    End Sub


    Private Sub frmEducatorData_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closes the shared connection, so a handler that keeps querying after closing this form
        ' must call OpenCon again.
        CloseCon()
        ' closeApplicationFlag is a global switch; when it is set, closing this form ends the
        ' whole application.
        If closeApplicationFlag Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the form is shown, because Load reads Vedid to fill or derive the ID and
    ''' date-of-birth cells.
    ''' </summary>
    Public WriteOnly Property EducatorId() As String
        Set(ByVal Value As String)
            Vedid = Value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; SaveEducatorInformation writes it to the Natemis column.
    ''' </summary>
    Public WriteOnly Property EmisNumber() As Double
        Set(ByVal Value As Double)
            m_EMISNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Set before showing the form; "Edit" loads an existing record, anything else starts a new
    ''' one.
    ''' </summary>
    Public WriteOnly Property FormMode() As String
        Set(ByVal Value As String)
            m_mode = Value
        End Set
    End Property

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' Moves on only if CheckSaveButton, given the save button whose colour marks unsaved
        ' edits, returns True.
        If CheckSaveButton(cmdSave, Me) Then
            With frmEducatorSubjectMajor
                ' Hands the same ID to the next form, then closes this one before showing it.
                .EducatorId = Vedid
                Me.Close()
                .Show()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns to the staff list only if CheckSaveButton allows leaving in the current save state.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If CheckSaveButton(cmdSave, Me) Then
            With frmSelectEducator
                ' Close runs FormClosed, which closes the shared connection, so OpenCon must run
                ' again before GetEducators can query.
                Me.Close()
                OpenCon()
                .GetEducators()
            End With
        End If

    End Sub


    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click
        Dim dr As DialogResult
        Try
            Dim myPrintdoc As New System.Drawing.Printing.PrintDocument
            Dim myPrintDialog As New PrintDialog
            myPrintDialog.Document = myPrintdoc

            ' Printing goes ahead only when the user confirms the print dialog.
            If myPrintDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The hidden heading rows are shown for a landscape printout and hidden again
                ' afterwards, so the on-screen layout is left as it was.
                gridgeneral.Row = 1
                gridgeneral.RowHidden = False
                gridgeneral.Row = 2
                gridgeneral.RowHidden = False
                gridgeneral.PrintOrientation = FPSpread.PrintOrientationConstants.PrintOrientationLandscape
                gridgeneral.PrintSheet()
                gridgeneral.Row = 1
                gridgeneral.RowHidden = True
                gridgeneral.Row = 2
                gridgeneral.RowHidden = True
            ElseIf dr = System.Windows.Forms.DialogResult.Cancel Then
                Return
            End If
        Catch ex As Exception
            ' Errors are reported through ErrorMessage instead of being raised, so a failed print
            ' leaves the form open.
            ErrorMessage("frmEducatorData", Err.Description, "Print Routine", Err.Number)
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        ' Resets the unsaved-changes colour up front; the grid keypress handler turns it yellow
        ' again on the next edit.
        cmdSave.BackColor = SystemColors.Control
        Try
            Dim Sacenumber
            Dim initials
            Dim Surname
            Dim idnumber
            Dim empnumber

            idnumber = Nothing
            empnumber = Nothing
            Sacenumber = Nothing
            gridgeneral.GetText(5, 11, idnumber)
            gridgeneral.GetText(2, 11, empnumber)
            Dim citizenshipcd
            ' The citizenship code in cell (9,9) decides whether the South African ID checks below
            ' apply.
            gridgeneral.GetText(9, 9, citizenshipcd)

            ' For citizenship 1 the stored Vedid, not the grid cells, must convert to an unsigned
            ' 64-bit number and be exactly 13 characters long, e.g. text with letters fails the
            ' conversion and "720314" passes it but fails the length check.
            If citizenshipcd = 1 Then
                Dim ID As System.UInt64
                Try
                    ID = Convert.ToUInt64(Vedid)
                Catch
                    UserMessage("The ID number for this staff member is NOT a valid South African ID number. You need to change the ID number of the staff member to a valid South African ID before Saving the staff member as a South African citizen." & vbNewLine & "NOTE! A valid South African ID is comprised of NUMERIC characters ONLY")
                    Exit Sub
                End Try
                If Vedid.Length <> 13 Then
                    UserMessage("The ID number for this staff member is NOT a valid South African ID number. You need to change the ID number of the staff member to a valid South African ID number before Saving the staff member as a South African citizen." & vbNewLine & "NOTE! A valid South African ID is comprised of 13 NUMERIC characters")
                    Exit Sub
                End If
            End If
            Surname = Nothing
            initials = Nothing
            gridgeneral.GetText(8, 5, Surname)
            gridgeneral.GetText(4, 5, initials)

            ' Surname (8,5) and initials (4,5) are both required; either one unset stops the save.
            If Surname Is Nothing Or initials Is Nothing Then
                UserMessage("You must enter the surname and the initials of the staff member before you can save.")
                Exit Sub
            End If

            Dim gender = Nothing
            Dim dateofbirth = Nothing
            Dim race = Nothing
            Dim citizenship = Nothing
            Dim country = Nothing
            gridgeneral.GetText(2, 9, gender)
            gridgeneral.GetText(2, 13, dateofbirth)
            gridgeneral.GetText(9, 13, race)
            gridgeneral.GetText(9, 9, citizenship)
            gridgeneral.GetText(5, 10, country)

            ' The checks run in a fixed order and stop at the first failure, moving the active
            ' cell to the question that still needs an answer.
            If citizenship Is Nothing Then
                MsgBox("You must answer the question on citizenship.")
                gridgeneral.SetActiveCell(9, 9)
                Exit Sub
            End If
            ' A non-citizen, code 2, must also name the country in cell (5,10).
            If citizenship = 2 And country = "" Then
                MsgBox("You must answer the question on country of citizenship.")
                gridgeneral.SetActiveCell(5, 10)
                Exit Sub
            End If

            ' Both an unset cell and an empty string count as a missing date of birth.
            If dateofbirth Is Nothing Or dateofbirth = "" Then
                MsgBox("You must answer the question on date of birth.")
                gridgeneral.SetActiveCell(2, 13)
                Exit Sub
            End If

            If gender Is Nothing Then
                MsgBox("You must answer the question on gender.")
                gridgeneral.SetActiveCell(2, 9)
                Exit Sub
            End If
            If race Is Nothing Then
                MsgBox("You must answer the question on population group.")
                gridgeneral.SetActiveCell(9, 13)
                Exit Sub
            End If
            ' Gender must be 1 or 2 and population group 1 to 5; an invalid entry is cleared from
            ' its cell before the save stops.
            If Not gender Is Nothing Then
                If gender <> "1" And gender <> "2" Then
                    MsgBox("You have not entered the correct gender symbol.")
                    gridgeneral.SetText(2, 9, "")
                    Exit Sub
                End If
            End If
            If Not race Is Nothing Then
                If race <> "1" And race <> "2" And race <> "3" And race <> "4" And race <> "5" Then
                    MsgBox("You have not entered the correct race symbol.")
                    gridgeneral.SetText(9, 13, "")
                    Exit Sub
                End If
            End If

            ' EducatorRequiredFields colours every missing required cell at once, so the user sees
            ' all missing answers rather than only the first.
            If EducatorRequiredFields() = False Then
                MsgBox("Please complete the highlighted fields to continue. ")
                Exit Sub
            End If

            'headoffice 

            Dim category = Nothing
            ' Question 3.2 in cell (9,4): under IsCET category 1 is refused, otherwise category 2
            ' is refused, matching the legend Load writes into (1,4).
            gridgeneral.GetText(9, 4, category)
            If IsCET() = True Then
                If Val(category) = 1 Then
                    MsgBox("CET staff can only be Management or Support staff, please correct the category in 3.2. ")
                    Exit Sub
                End If
            Else
                If Val(category) = 2 Then
                    MsgBox("CLC staff can not be Management staff, please correct the category in 3.2. ")
                    Exit Sub
                End If
            End If

            Dim headOffice = Nothing

            ' Cell (9,3) is set to 1 under IsCET and 2 otherwise when a record is loaded, then
            ' locked; a 1 there combined with category 1 is refused.
            gridgeneral.GetText(9, 3, headOffice)
            If Val(headOffice) = 1 And Val(category) = 1 Then
                MsgBox("Lecture staff cannot be members of staff at Head Office, please correct 3.1. ")
                Exit Sub
            End If

            'category
            category = Nothing
            ' Question 3.20 in cell (9,19), reusing the category variable: under IsCET codes 3 to
            ' 7 are refused, e.g. 5 fails because 5 > 2 and 5 < 8, while 2 and 8 pass; otherwise
            ' any code below 3 is refused, including an empty cell whose Val is 0.
            gridgeneral.GetText(9, 19, category)
            If IsCET() = True Then
                If Val(category) > 2 And Val(category) < 8 Then
                    MsgBox("Head Office staff can only be Principal, Deputy Principal or support staff please correct the category in 3.20. ")
                    Exit Sub
                End If
            Else
                If Val(category) < 3 Then
                    MsgBox("CLC staff can not be Principal or Deputy Principal, please correct the category in 3.20. ")
                    Exit Sub
                End If
            End If


            ' The member record is written before the training rows, both keyed by Vedid, and the
            ' mode becomes Edit so a second save updates instead of inserting.
            SaveEducatorInformation(Vedid)
            Savetraining(Vedid)
            m_mode = "Edit"
        Catch ex As Exception
            ErrorMessage("frmEducatorData", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub

    Private Sub grided1_KeyPress(ByRef KeyAscii As Short)
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub

    Public Sub Printgrid()
        Dim dr As DialogResult
        Try
            Dim myPrintdoc As New System.Drawing.Printing.PrintDocument
            Dim myPrintDialog As New PrintDialog
            myPrintDialog.Document = myPrintdoc

            If myPrintDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                gridgeneral.SetText(1, 1, " EMIS NUMBER: " & gEmisnumber & " : STAFF DETAILS")

                gridgeneral.SetText(1, 2, " Staff Details")

                gridgeneral.PrintSheet()
                gridgeneral.SetText(1, 1, "")
                gridgeneral.SetText(1, 2, "")

            ElseIf dr = System.Windows.Forms.DialogResult.Cancel Then
                Return
            End If
        Catch ex As Exception
            ErrorMessage("frmEducatorData", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a command on the shared connection cn; the caller appends one parameter per ? in the
    ''' order the placeholders appear.
    ''' </summary>
    Private Function CreateCommand(ByVal sql As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = sql
        Return cmd
    End Function

    ''' <summary>
    ''' Binds a value as a Unicode text parameter, turning Nothing into an empty string.
    ''' </summary>
    Private Sub AddTextParameter(ByVal cmd As ADODB.Command, ByVal value As Object)
        Dim textValue As String
        If value Is Nothing Then
            textValue = ""
        Else
            textValue = CStr(value)
        End If
        ' The declared size follows the text length but never drops below 1, because ADO rejects a
        ' variable-length parameter of size 0: "" is sent with size 1 and "Smith" with size 5.
        cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, textValue.Length), textValue))
    End Sub

    ''' <summary>
    ''' Binds a Double; the size argument is 0 because a double has a fixed width.
    ''' </summary>
    Private Sub AddNumberParameter(ByVal cmd As ADODB.Command, ByVal value As Double)
        cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, value))
    End Sub

    Private Sub SaveEducatorInformation(ByRef Vedid As String)
        ' Uses the class-level rs, opened with a static cursor and optimistic locking so fields
        ' can be assigned and then committed with Update.
        rs = New ADODB.Recordset
        Try
            ' Edit mode opens the row whose IDnumber matches Vedid; otherwise the whole table is
            ' opened only so AddNew can append a new row.
            If m_mode = "Edit" Then
                Dim cmdSelect As ADODB.Command = CreateCommand("Select * from tbl_educator_information where IDnumber = ?")
                AddTextParameter(cmdSelect, Vedid)
                rs.Open(cmdSelect, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Else
                rs.Open("Select * from tbl_educator_information", cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rs.AddNew()
            End If
            ' Natemis comes from the EmisNumber property, while the year and province come from
            ' globals.
            rs.Fields("Natemis").Value = m_EMISNumber
            rs.Fields("datayear").Value = gYear
            rs.Fields("idnumber").Value = Vedid
            rs.Fields("ProvinceCD").Value = gProvCD
            Dim head
            head = Nothing
            ' Each answer is read from its grid cell (column, row); coded answers go through Val,
            ' so an empty cell is stored as 0, and free text goes through safesql.
            gridgeneral.GetText(9, 4, head)
            rs.Fields("category").Value = Val(head)
            Dim title

            title = Nothing
            gridgeneral.GetText(2, 5, title)
            rs.Fields("title").Value = safesql(title)

            Dim surname
            surname = Nothing
            gridgeneral.GetText(8, 5, surname)
            rs.Fields("surname").Value = safesql(surname)

            Dim initials
            initials = Nothing
            gridgeneral.GetText(4, 5, initials)
            rs.Fields("initials").Value = safesql(initials)

            Dim citizenship
            citizenship = Nothing
            gridgeneral.GetText(9, 9, citizenship)
            rs.Fields("citizenship").Value = Val(citizenship)

            Dim VCitizenship
            VCitizenship = Nothing
            gridgeneral.GetText(5, 10, VCitizenship)
            ' Appending "" turns an unset country cell into an empty string before it is stored.
            rs.Fields("citizenshipcountry").Value = safesql(VCitizenship & "")

            Dim persalno
            persalno = Nothing
            gridgeneral.GetText(2, 6, persalno)
            rs.Fields("persalno").Value = Val(persalno)

            Dim empno
            empno = Nothing
            gridgeneral.GetText(8, 6, empno)
            rs.Fields("employeenumber").Value = Val(empno)

            Dim Dateofbirth
            Dateofbirth = Nothing
            gridgeneral.GetText(2, 13, Dateofbirth)
            ' The date of birth is stored exactly as read from cell (2,13), without conversion.
            rs.Fields("dateofbirth").Value = Dateofbirth

            Dim sace
            sace = Nothing
            gridgeneral.GetText(2, 8, sace)
            ' Unset optional cells are replaced with "" before storing, so the column receives an
            ' empty string.
            If sace Is Nothing Then
                sace = ""
            End If

            rs.Fields("sace").Value = safesql(sace)

            Dim racecd
            racecd = Nothing
            gridgeneral.GetText(9, 13, racecd)
            If racecd Is Nothing Then
                racecd = ""
            End If
            ' raceCD is stored as the text read, not through Val; cmdSave_Click has already
            ' limited it to 1 to 5.
            rs.Fields("raceCD").Value = racecd

            Dim cellphone
            cellphone = Nothing
            gridgeneral.GetText(2, 14, cellphone)
            If cellphone Is Nothing Then
                cellphone = ""
            End If
            rs.Fields("cellphone").Value = safesql(cellphone)

            Dim telhome
            telhome = Nothing
            gridgeneral.GetText(8, 14, telhome)
            If telhome Is Nothing Then
                telhome = ""
            End If
            rs.Fields("telephone_home").Value = safesql(telhome)

            Dim homelanguage
            homelanguage = Nothing
            gridgeneral.GetText(9, 15, homelanguage)
            If homelanguage Is Nothing Then
                homelanguage = ""
            End If
            rs.Fields("homelanguageCD").Value = Val(homelanguage)

            Dim gdr

            gdr = Nothing

            gridgeneral.GetText(2, 9, gdr)
            If gdr Is Nothing Then
                gdr = ""
            End If
            rs.Fields("genderCD").Value = Val(gdr)

            Dim disability

            disability = Nothing
            gridgeneral.GetText(9, 16, disability)
            If disability Is Nothing Then
                disability = ""
            End If
            rs.Fields("disabilityCD").Value = Val(disability)

            Dim disabilityother

            disabilityother = Nothing
            gridgeneral.GetText(2, 17, disabilityother)
            If disabilityother Is Nothing Then
                disabilityother = ""
            End If
            rs.Fields("DisabilityOther").Value = safesql(disabilityother)

            Dim actualcategory

            actualcategory = Nothing
            gridgeneral.GetText(9, 19, actualcategory)
            If actualcategory Is Nothing Then
                actualcategory = ""
            End If
            rs.Fields("actualcategoryCD").Value = Val(actualcategory)

            Dim Nature

            Nature = Nothing
            gridgeneral.GetText(9, 20, Nature)
            If Nature Is Nothing Then
                Nature = ""
            End If
            rs.Fields("NatureofappointmentCD").Value = Val(Nature)

            Dim Durationofappointment

            Durationofappointment = Nothing
            gridgeneral.GetText(9, 21, Durationofappointment)
            If Durationofappointment Is Nothing Then
                Durationofappointment = ""
            End If
            rs.Fields("AppointmentDurationCD").Value = Val(Durationofappointment)

            Dim remun

            remun = Nothing
            gridgeneral.GetText(9, 22, remun)
            If remun Is Nothing Then
                remun = ""
            End If
            rs.Fields("RemunerationCD").Value = Val(remun)

            Dim ict

            ict = Nothing
            gridgeneral.GetText(9, 23, ict)
            If ict Is Nothing Then
                ict = ""
            End If
            rs.Fields("ictusage").Value = Val(ict)

            ' Every saved record is marked active.
            rs.Fields("activestatus").Value = True
            rs.Update()

            rs.Close()
            ' Switches to Edit so a later call updates the row just inserted instead of adding
            ' another.
            m_mode = "Edit"
            ' Logs the save against the current user together with the member's ID.
            SaveLogData(g_user, g_usercode, "Educator Data :" & Vedid, gEmisnumber, Now)
        Catch ex As Exception
            ErrorMessage("frmEducatorData", Err.Description, "Save Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored record into the grid; the save button is reset only when a record was
    ''' found, since the loaded values match what is stored.
    ''' </summary>
    Private Sub getEducatorData(ByRef Vedid As String)
        'populates the grid with information from the tables
        'educator information
        If GetEducatorInformation() = False Then
            Exit Sub
        End If

        cmdSave.BackColor = SystemColors.Control
    End Sub

    Private Function GetEducatorInformation() As Boolean
        ' Local recordset that hides the class-level rs; the function returns True when a row for
        ' Vedid exists.
        Dim rs As New ADODB.Recordset
        Dim cmdSelect As ADODB.Command = CreateCommand("Select * from tbl_educator_information where IDNumber = ?")
        AddTextParameter(cmdSelect, Vedid)
        rs.Open(cmdSelect)
        If Not rs.EOF Then
            GetEducatorInformation = True
            ' Each column goes back to the same cell that SaveEducatorInformation reads it from.
            gridgeneral.SetText(2, 5, rs.Fields("title").Value)
            gridgeneral.SetText(8, 5, rs.Fields("surname").Value)
            gridgeneral.SetText(4, 5, rs.Fields("initials").Value)
            gridgeneral.SetText(2, 6, rs.Fields("persalno").Value)
            gridgeneral.SetText(8, 6, rs.Fields("employeenumber").Value)
            gridgeneral.SetText(9, 4, rs.Fields("category").Value)
            gridgeneral.SetText(2, 8, rs.Fields("sace").Value)
            gridgeneral.SetText(2, 9, rs.Fields("genderCD").Value)
            gridgeneral.SetText(9, 9, rs.Fields("citizenship").Value)
            ' The ID is shown in (2,11) for citizenship 1, and in (5,11) with the country in
            ' (5,10) for citizenship 2; any other code leaves both ID cells unfilled.
            If CInt(rs.Fields("citizenship").Value) = 1 Then
                gridgeneral.SetText(2, 11, rs.Fields("idnumber").Value)
            ElseIf CInt(rs.Fields("citizenship").Value) = 2 Then
                gridgeneral.SetText(5, 11, rs.Fields("idnumber").Value)
                gridgeneral.SetText(5, 10, rs.Fields("citizenshipcountry").Value)
            Else '3 do not or refuse to disclose
            End If

            gridgeneral.SetText(9, 23, rs.Fields("ictusage").Value)

            gridgeneral.SetText(2, 13, rs.Fields("dateofbirth").Value)
            gridgeneral.SetText(9, 13, rs.Fields("raceCD").Value)
            gridgeneral.SetText(2, 14, rs.Fields("cellphone").Value)
            gridgeneral.SetText(8, 14, rs.Fields("telephone_home").Value)
            gridgeneral.SetText(9, 15, rs.Fields("homelanguageCD").Value)
            gridgeneral.SetText(9, 16, rs.Fields("disabilityCD").Value)
            ' The free-text disability is shown only for disability code 6, the same code for
            ' which EducatorRequiredFields demands cell (2,17).
            If rs.Fields("disabilityCD").Value = 6 Then
                gridgeneral.SetText(2, 17, rs.Fields("disabilityother").Value)
            End If
            gridgeneral.SetText(9, 19, rs.Fields("actualcategoryCD").Value)
            gridgeneral.SetText(9, 20, rs.Fields("NatureofappointmentCD").Value)
            gridgeneral.SetText(9, 21, rs.Fields("AppointmentdurationCD").Value)
            gridgeneral.SetText(9, 22, rs.Fields("remunerationCD").Value)
            ' 3.24
            gridgeneral.SetText(9, 39, rs.Fields("qualificationCategory").Value)
        Else
            ' With no stored row, the ID cells and date of birth are filled the same way Load
            ' fills them for a new member.
            GetEducatorInformation = False

            gridgeneral.SetText(2, 11, Vedid)
            gridgeneral.SetText(5, 11, Vedid)
            If IsNumeric(Vedid) And Vedid.Length = 13 Then
                gridgeneral.SetText(2, 13, "19" & Vedid.Substring(0, 2) & "/" & Vedid.Substring(2, 2) & "/" & Vedid.Substring(4, 2))
            Else
                gridgeneral.SetText(2, 13, "")
            End If

        End If


        ' Whether or not a row was found, cell (9,3) is set from IsCET and then locked at row 3,
        ' column 9.
        If IsCET() = True Then
            gridgeneral.SetText(9, 3, "1") 'Head office
        Else
            gridgeneral.SetText(9, 3, "2") 'Lecture
        End If

        gridgeneral.Row = 3
        gridgeneral.Col = 9
        gridgeneral.Lock = True
    End Function


    ''' <summary>
    ''' Returns False if any required cell is unset or "0"; every cell is checked and coloured
    ''' yellow when missing or white when filled, so highlights left by an earlier attempt are
    ''' cleared.
    ''' </summary>
    Private Function EducatorRequiredFields()
        'Checks if the required fields has been filled in
        EducatorRequiredFields = True
        Dim actcat
        With gridgeneral
            'category
            actcat = Nothing
            gridgeneral.GetText(9, 4, actcat)
            ' Col and Row select the cell whose BackColor the next assignment changes, so they
            ' must name the cell just read.
            .Col = 9
            .Row = 4
            If actcat Is Nothing Or actcat = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            'surname
            Dim sname
            sname = Nothing
            gridgeneral.GetText(2, 5, sname)
            .Col = 2
            .Row = 5
            If sname Is Nothing Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim gdr
            gdr = Nothing
            gridgeneral.GetText(2, 9, gdr)
            .Col = 2
            .Row = 9
            If gdr Is Nothing Or gdr = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim cat
            cat = Nothing
            gridgeneral.GetText(9, 9, cat)
            .Col = 9
            .Row = 9
            If cat Is Nothing Or cat = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim dateofbirth
            dateofbirth = Nothing
            gridgeneral.GetText(2, 13, dateofbirth)
            .Col = 2
            .Row = 13
            If dateofbirth Is Nothing Or dateofbirth = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim racecd
            racecd = Nothing
            gridgeneral.GetText(9, 13, racecd)
            .Col = 9
            .Row = 13
            If racecd Is Nothing Or racecd = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim state
            state = Nothing
            gridgeneral.GetText(9, 15, state)
            .Col = 9
            .Row = 15
            If state Is Nothing Or state = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim disabilit
            disabilit = Nothing
            gridgeneral.GetText(9, 16, disabilit)
            .Col = 9
            .Row = 16
            If disabilit Is Nothing Or disabilit = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim spec
            spec = Nothing
            gridgeneral.GetText(2, 17, spec)
            .Col = 2
            .Row = 17
            ' Cell (2,17) is required only when disability (9,16) is 6; otherwise it is coloured
            ' white even if empty.
            If Val(disabilit) = 6 And spec Is Nothing Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False
            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim high
            high = Nothing
            gridgeneral.GetText(9, 19, high)
            .Col = 9
            .Row = 19
            If high Is Nothing Or high = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim acad
            acad = Nothing
            gridgeneral.GetText(9, 20, acad)
            .Col = 9
            .Row = 20
            If acad Is Nothing Or acad = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If
            ' duration of appoint
            Dim duration
            duration = Nothing
            gridgeneral.GetText(9, 21, duration)
            .Col = 9
            .Row = 21
            If duration Is Nothing Or duration = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If
            ' remuneration
            Dim remun
            remun = Nothing
            gridgeneral.GetText(9, 22, remun)
            .Col = 9
            .Row = 22
            If remun Is Nothing Or remun = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If

            Dim ict
            ict = Nothing
            gridgeneral.GetText(9, 23, ict)
            .Col = 9
            .Row = 23
            If ict Is Nothing Or ict = "0" Then
                .BackColor = System.Drawing.Color.Yellow
                EducatorRequiredFields = False

            Else
                .BackColor = System.Drawing.Color.White
            End If
        End With

    End Function

    ''' <summary>
    ''' Replaces the member's training rows: deletes those for this EMIS number, capture, ID and
    ''' year, then inserts one row per filled grid row.
    ''' </summary>
    Private Sub Savetraining(ByRef Vedid As String)
        Try
            ' Only the ID is bound as a parameter; the EMIS number, capture and year are placed
            ' into the SQL text.
            Dim cmdDelete As ADODB.Command = CreateCommand("Delete from tbl_Educator_Training Where NatEMIS = " & gEmisnumber & " and CaptureCD = " & gcaptureCD & " and IDnumber = ? and DataYear =" & gYear)
            AddTextParameter(cmdDelete, Vedid)
            cmdDelete.Execute()

            ' Grid rows 29 to 38 hold up to ten courses, with name, own, department, hours and
            ' provider in columns 2, 5, 6, 7 and 8.
            For i As Int16 = 29 To 38
                Dim cname
                Dim own
                Dim hours
                Dim provider
                Dim dep
                cname = Nothing
                hours = Nothing
                provider = Nothing
                own = Nothing
                dep = Nothing
                gridgeneral.GetText(2, i, cname)
                gridgeneral.GetText(5, i, own)
                gridgeneral.GetText(6, i, dep)
                gridgeneral.GetText(7, i, hours)
                gridgeneral.GetText(8, i, provider)
                ' Unset or non-numeric hours are saved as 0, e.g. "ten" becomes 0; empty own and
                ' department cells also become 0, and an unset provider becomes "".
                If hours Is Nothing Then
                    hours = 0
                ElseIf Not IsNumeric(hours) Then
                    hours = 0
                End If
                If Not own Is Nothing Then
                    If TypeOf (own) Is String Then
                        If own = "" Then
                            own = 0
                        End If
                    End If
                Else
                    own = 0
                End If
                If Not dep Is Nothing Then
                    If TypeOf (dep) Is String Then
                        If dep = "" Then
                            dep = 0
                        End If
                    End If
                Else
                    dep = 0
                End If

                If Not provider Is Nothing Then
                    If TypeOf (provider) Is String Then
                        If provider = "" Then
                            provider = ""
                        End If
                    End If
                Else
                    provider = ""
                End If
                ' Rows without a course name are skipped; an unset name compares equal to "" in VB
                ' and is skipped too.
                If cname <> "" Then
                    Dim cmdInsert As ADODB.Command = CreateCommand("Insert into tbl_Educator_Training(NatEmis, IDnumber,CaptureCD, Datayear,CourseName,CourseHours,CourseProvider,Own,Department)" & "VALUES (" & gEmisnumber & ",?," & gcaptureCD & "," & gYear & ",?,?,?,?,?)")
                    ' Parameters are appended in the order of the ? placeholders: ID, course name,
                    ' hours, provider, own, department.
                    AddTextParameter(cmdInsert, Vedid)
                    AddTextParameter(cmdInsert, cname)
                    AddNumberParameter(cmdInsert, Val(hours))
                    AddTextParameter(cmdInsert, provider)
                    AddNumberParameter(cmdInsert, Val(own))
                    AddNumberParameter(cmdInsert, Val(dep))
                    cmdInsert.Execute()
                End If
            Next
            SaveLogData(g_user, g_usercode, "tbl_Educator_Training", gEmisnumber, Now)

            ' Savetraining runs last in a save, so it resets the save button colour once both
            ' tables are written.
            cmdSave.BackColor = SystemColors.Control
        Catch ex As Exception
            ErrorMessage("frmEducatorData", Err.Description, "Save Training Data Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Fills training rows from row 29 downward in the order the recordset returns them; only the
    ''' rows of this centre and capture, which Savetraining replaces.
    ''' </summary>
    Private Sub GetTraining(ByRef Vedid As String)

        ' Local recordset that hides the class-level rs.
        Dim rs As New ADODB.Recordset
        Dim i As Int16

        Try
            ' Matches the same four keys that Savetraining deletes by; here the EMIS number and
            ' capture are bound as numbers.
            Dim cmdSelect As ADODB.Command = CreateCommand("Select * from tbl_educator_training where NatEMIS = ? and CaptureCD = ? and IDNumber = ? and datayear = " & gYear)
            AddNumberParameter(cmdSelect, gEmisnumber)
            AddNumberParameter(cmdSelect, gcaptureCD)
            AddTextParameter(cmdSelect, Vedid)
            rs.Open(cmdSelect)
            ' Records fill consecutive grid rows from 29 onward, one row per record.
            i = 29
            While Not rs.EOF()
                gridgeneral.SetText(2, i, rs.Fields("coursename").Value)
                gridgeneral.SetText(5, i, rs.Fields("Own").Value)
                gridgeneral.SetText(6, i, rs.Fields("Department").Value)
                gridgeneral.SetText(7, i, rs.Fields("CourseHours").Value)
                gridgeneral.SetText(8, i, rs.Fields("courseprovider").Value)
                rs.MoveNext()
                i = i + 1
            End While
            rs.Close()
        Catch ex As Exception
            ' After the error is reported, End terminates the whole application.
            ErrorMessage("frmEducatorData", Err.Description, "Get Training Data Routine", Err.Number)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Any keypress in the grid turns the save button yellow to mark unsaved changes.
    ''' </summary>
    Private Sub gridgeneral_KeyPressEvent(ByVal sender As System.Object, ByVal e As AxFPSpread._DSpreadEvents_KeyPressEvent) Handles gridgeneral.KeyPressEvent
        cmdSave.BackColor = System.Drawing.Color.Yellow
    End Sub
End Class
