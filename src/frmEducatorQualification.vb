' Shows and edits which qualification codes above 32 an educator holds for the current survey
' year, using a spread grid backed by tbl_Educator_qualificationtypes. On load the form centres
' itself, opens the shared connection and ticks column 3 of the grid for each stored code, with
' rows mapped to codes by fixed offsets. Saving deletes all of the educator's codes above 32 for
' that year, then inserts one row for each ticked grid row. A mouse press on the grid turns the
' Save button yellow, and a completed save turns it back. Vedid must be set through EducatorId or
' Edid before the form loads, because both loading and saving filter on it.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Exception
Imports System.Drawing.Printing


Public Class frmEducatorQualification

    Dim m_EMISNumber As Double
    ''' <summary>
    ''' Educator ID used by every query here; both EducatorId and Edid write it.
    ''' </summary>
    Dim Vedid As String
    Dim rs As ADODB.Recordset

    Private Sub frmfrmEducatorQualification_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form in the primary screen's working area.
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STAFF INFORMATION] - (Emis Number = " & gEmisnumber & ",  CaptureID = " & gcaptureCD & ")"

        ' Rows 1 and 2 hold a print heading and stay hidden on screen; Printgrid shows them only
        ' while printing.
        gridQual.SetText(1, 1, "EMIS NUMBER: " & gEmisnumber & " ")
        gridQual.Row = 1
        gridQual.RowHidden = True

        gridQual.SetText(1, 2, "Staff Details")
        gridQual.Row = 2
        gridQual.RowHidden = True

        ' The connection must be open before the load query runs; FormClosed closes it again.
        OpenCon()
        GetEducatorqualifications()
        gridQual.SetActiveCell(3, 5)
    End Sub

    WriteOnly Property EducatorId() As String
        Set(ByVal Value As String)
            Vedid = Value

        End Set
    End Property
    WriteOnly Property EmisNumber() As Double
        Set(ByVal Value As Double)
            m_EMISNumber = Value
        End Set
    End Property
    WriteOnly Property Edid() As String

        Set(ByVal NewPropertyValue As String)
            Vedid = NewPropertyValue
        End Set
    End Property


    Private Sub cmdEducatorList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEducatorList.Click

        If CheckSaveButton(cmdSave, Me) = True Then
            With frmSelectEducator
                Me.Close()

                ' Me.Close raises FormClosed, which calls CloseCon, so the connection is reopened
                ' before the educator list loads.
                OpenCon()

                .GetEducators()

                closeApplicationFlag = False


            End With
        Else
            Exit Sub
        End If


    End Sub

    Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevious.Click


        If CheckSaveButton(cmdSave, Me) = True Then
            With frmEducatorSubjectMajor

                ' Passes the current educator on, so the previous page opens for the same person.
                .EducatorId = Vedid

                Me.Close()

                .Show()
            End With
        Else
            Exit Sub
        End If

    End Sub

    Private Sub cmdPrintPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPage.Click

        Dim res As DialogResult

        Try

            ' This document only feeds the dialog; the grid prints itself through Printgrid.
            Dim docToPrint As New PrintDocument
            Dim dlgPrint As New System.Windows.Forms.PrintDialog
            dlgPrint.Document = docToPrint


            If dlgPrint.ShowDialog() = DialogResult.OK Then
                Printgrid()
            ElseIf res = DialogResult.Cancel Then
                Exit Sub
            End If


        Catch eX As Exception
            ErrorMessage("frmEducatorData", Err.Description, "Print Routine", Err.Number)

        End Try

    End Sub

    ''' <summary>
    ''' Ticks column 3 and highlights column 2 for each stored code: codes 33 to 37 map to rows 5 to
    ''' 9 and codes 38 to 40 to rows 11 to 13, so code 35 lands in row 7 and code 39 in row 12.
    ''' </summary>
    Private Sub GetEducatorqualifications()
        Dim i As Short

        Try

            rs = New ADODB.Recordset
            ' Single quotes in the ID are doubled so the ID stays inside the SQL string literal.
            rs.Open("select * from tbl_Educator_qualificationtypes where IDnumber = '" & Replace(Vedid, "'", "''") & "' and qualificationCD > 32 and datayear = " & gYear, cn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)

            Do While Not rs.EOF
                Select Case rs.Fields("qualificationCD").Value
                    Case 33 To 37
                        i = rs.Fields("qualificationCD").Value - 28
                    Case 38 To 40
                        i = rs.Fields("qualificationCD").Value - 27
                End Select
                gridQual.SetText(3, i, "1")
                gridQual.Col = 2
                gridQual.Row = i
                gridQual.BackColor = Color.Yellow
                rs.MoveNext()
            Loop

            rs.Close()

        Catch eX As Exception
            MsgBox(Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the stored codes wholesale, deleting before inserting, so unticking a box removes
    ''' its code on the next save.
    ''' </summary>
    Private Sub SaveEducatorQualifications()

        Dim i As Int16
        Dim qualificationCode As Int16
        Dim qualificationCD As Object


        Try

            cn.Execute("Delete from  tbl_Educator_qualificationtypes where IDnumber = '" & Replace(Vedid, "'", "''") & "' and qualificationCD > 32 and datayear = " & gYear)

            For i = 5 To 13
                qualificationCD = Nothing
                ' Column 3 holds the tick; an empty cell leaves the value as Nothing, and that row
                ' is skipped.
                gridQual.GetText(3, i, qualificationCD)

                If qualificationCD Is Nothing Then
                    'skip
                Else
                    If qualificationCD = "1" Then

                        qualificationCD = Nothing
                        ' The code to store comes from column 1 of the same row and is converted
                        ' with Val, so the text "35" gives 35.
                        gridQual.GetText(1, i, qualificationCD)

                        If qualificationCD <> "" Then
                            qualificationCode = Val(qualificationCD)
                        End If

                        cn.Execute("insert into tbl_Educator_qualificationtypes(NatEMIS,datayear,IDNumber,qualificationCD)VALUES(" & gEmisnumber & "," & gYear & ",'" & Replace(Vedid, "'", "''") & "'," & qualificationCode & ")")


                    End If
                End If
            Next

            ' Runs only if every statement above succeeded; after an exception the button keeps
            ' its colour.
            cmdSave.BackColor = SystemColors.Control

        Catch eX As Exception
            ErrorMessage("frmEducatorQualification", Err.Description, "Save Data Routine", Err.Number)
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            SaveEducatorQualifications()
            ' SaveEducatorQualifications handles its own exceptions, so this log entry is written
            ' whether or not the inserts succeeded.
            SaveLogData(g_user, g_usercode, "Staff Qualifications: " & Vedid, gEmisnumber, Now)
        Catch eX As Exception
            MsgBox(Err.Description)

        End Try

    End Sub

    Private Sub frmEducatorQualification_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        CloseCon()

        ' closeApplicationFlag decides whether closing this form ends the whole program.
        If closeApplicationFlag = True Then
            Application.Exit()
        End If


    End Sub
    Sub Printgrid()

        Try

            ' The heading rows are unhidden for the printout and hidden again afterwards.
            gridQual.Row = 1
            gridQual.RowHidden = False

            gridQual.Row = 2
            gridQual.RowHidden = False

            gridQual.PrintSheet()

            gridQual.Row = 1
            gridQual.RowHidden = True

            gridQual.Row = 2
            gridQual.RowHidden = True


        Catch eX As Exception
            ErrorMessage("frmEducatorQualification", Err.Description, "Print Routine", Err.Number)
        End Try

    End Sub

    Private Sub gridQual_MouseDownEvent(ByVal sender As Object, ByVal e As AxFPSpread._DSpreadEvents_MouseDownEvent) Handles gridQual.MouseDownEvent
        ' Any press in the grid counts as an edit and marks the Save button as pending.
        cmdSave.BackColor = Color.Yellow

    End Sub
End Class
