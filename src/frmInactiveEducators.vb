' Lists the staff members marked inactive for the current EMIS number in a grid and lets the user
' restore or permanently delete selected ones. Loading opens the shared connection and fills the
' grid through GetEducators. Restore and delete both call GetEducators again afterwards so the
' grid matches the database. Grid column 2 holds the ID number that keys every update and delete.
' Restore acts on rows whose column 4 reads 1 and delete on rows whose column 5 reads 1, each
' scanning the same 100 rows that GetEducators clears. Closing the form closes the connection.
Imports ADODB


Public Class frmInactiveEducators
    ''' <summary>
    ''' Recordset used only by GetEducators, which opens and closes it within each call.
    ''' </summary>
    Dim rs As Recordset

    Dim vcol As Short
    Dim vSchoolCode As Double
    Dim VSchoolName As String
    Dim vprov As Short
    ''' <summary>
    ''' vIDNumber is shared by the restore, delete and print handlers to hold the column 2 ID of the
    ''' row being read.
    ''' </summary>
    Dim vEducator, vIDNumber As Object
    Dim m_EMISNumber As Double
    Dim Vedid As String
    Dim gridcol, gridrow As Short
    Dim GridTxt As Object
    Dim m_mode As String

    Private Sub frmInactiveEducators_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        OpenCon()
        ' Centres the form on the primary screen's working area.
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2

        Me.Text = gYear.ToString & " " & gInstType & " Annual Survey [STAFF LIST] - " & "(Emis Number = " & gEmisnumber & ", " & " CaptureID = " & gcaptureCD & ")"

        OpenCon()

        vcol = 1
        GetEducators()
    End Sub
    ''' <summary>
    ''' Also runs when cmdClose disposes the form, so the connection opened at load is always
    ''' released here.
    ''' </summary>
    Private Sub frmInactiveEducators_FormClosed(eventSender As Object, eventArgs As FormClosedEventArgs) Handles Me.FormClosed
        CloseCon()
    End Sub


    ''' <summary>
    ''' Rebuilds the grid from scratch by clearing the 5-column, 100-row block first, so educators
    ''' restored or deleted since the last fill drop out of the list.
    ''' </summary>
    Sub GetEducators()
        Try
            gridEducator.ClearRange(1, 1, 5, 100, True)
            Dim initialText As Object
            Dim counter As Short

            counter = 1
            rs = New ADODB.Recordset()
            ' Only educators with ActiveStatus False at the current EMIS number are read, and the
            ' cursor is walked forward once.
            rs.Open("Select IDNumber,Initials,Surname,PersalNo,ActiveStatus from tbl_Educator_information where ActiveStatus=False and NatEMIS =" & gEmisnumber, cn, CursorTypeEnum.adOpenStatic)
            While rs.EOF = False
                ' Column 1 shows initials and surname joined by two spaces; for example, initials
                ' J and surname Smith give "J  Smith".
                initialText = rs.Fields("initials").Value & "  " & rs.Fields("surname").Value
                gridEducator.SetText(1, counter, initialText)
                gridEducator.SetText(2, counter, rs.Fields("IDNumber").Value)
                gridEducator.SetText(3, counter, rs.Fields("PersalNo").Value)
                gridEducator.SetText(4, counter, rs.Fields("ActiveStatus").Value)
                ' Each filled row is made visible in turn, starting at row 1.
                gridEducator.Row = counter
                gridEducator.RowHidden = False

                rs.MoveNext()
                counter = counter + 1
            End While
            rs.Close()
        Catch myerror As Exception
            ErrorMessage("frmSelectSchool", Err.Description, "Load Schools Routine", Err.Number)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Restores each selected inactive educator by setting ActiveStatus back to True, then reloads
    ''' the lists.
    ''' </summary>
    Private Sub cmdRestore_Click(sender As Object, e As EventArgs) Handles cmdRestore.Click

        'Restore
        Dim Checked As Object
        Dim counter, rowcounter As Short
        Try
            rowcounter = 0
            counter = 1
            Do While counter <= 100
                Checked = Nothing
                gridEducator.GetText(1, counter, Checked)
                vIDNumber = Nothing
                gridEducator.GetText(2, counter, vIDNumber)
                ' The empty-ID check and the confirmation run only while rowcounter is still 0,
                ' that is, before anything has been restored. An empty ID at row 1 therefore ends
                ' the handler with a message.
                If rowcounter = 0 Then
                    If vIDNumber = "" Then
                        MsgBox("There are no records to restore or there are empty records selected for restore.")
                        rowcounter = rowcounter + 1
                        Exit Sub
                    Else
                        Dim Msg As String = "This action will restore the selected Staff member. Are you sure you want to continue?"
                        If UserQuestion(Msg) = False Then
                            Exit Sub
                        End If
                    End If
                End If
                If vIDNumber <> "" Then
                    If Checked <> "" Then
                        Checked = Nothing
                        gridEducator.GetText(4, counter, Checked)
                        If Checked <> "" Then
                            ' A row is restored only when column 4 reads 1. The ID is bound as a
                            ' parameter rather than joined into the SQL text.
                            If Checked = 1 Then
                                Dim cmdUpdate As New ADODB.Command
                                cmdUpdate.ActiveConnection = cn
                                cmdUpdate.CommandText = "Update tbl_Educator_information set ActiveStatus = True where IDNumber = ?"
                                cmdUpdate.Parameters.Append(cmdUpdate.CreateParameter("IDNumber", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(vIDNumber)))
                                cmdUpdate.Execute()
                                rowcounter = rowcounter + 1

                            End If
                        End If
                    End If
                End If
                counter = counter + 1
            Loop
            ' Refills this grid and also asks frmSelectEducator to reload its list.
            GetEducators()
            frmSelectEducator.GetEducators()
        Catch myerror As Exception
            Dim Msg As String = "frmInactiveEducators"
            ErrorMessage(Msg, Err.Description, "Restore Routine", Err.Number)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Permanently removes each educator whose column 5 reads 1, along with that educator's
    ''' training and qualification-type rows, after two confirmations.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        ' Delete
        Dim Checked As Object
        Dim counter, rowcounter As Short
        Dim Msg As String
        Dim asked As Boolean
        Try
            counter = 1
            Do While counter <= 100
                Checked = Nothing
                gridEducator.GetText(2, counter, Checked)
                vIDNumber = Checked
                ' The two confirmations are asked once, at the first listed row.
                If vIDNumber <> "" And asked Then
                ElseIf vIDNumber <> "" Then
                    ' Setting asked makes the first non-empty row the only one that triggers the
                    ' two prompts. Answering No to either prompt leaves the handler before any row
                    ' is deleted.
                    asked = True
                    Msg = "This action will delete all selected Staff members. Are you sure you want to continue?"
                    If UserQuestion(Msg) = False Then
                        rowcounter = rowcounter + 1
                        Exit Sub
                    Else

                        Msg = "Are you sure you want to delete?"
                        If UserQuestion(Msg) = False Then
                            Exit Sub
                        End If
                    End If
                Else
                    ' The "nothing to delete" message appears at most once, because rowcounter is
                    ' raised after it is shown. The loop still goes on to the remaining rows.
                    If rowcounter = 0 Then
                        MsgBox("Sorry! There are no records to delete or there are empty records selected for deleting.")
                        rowcounter = rowcounter + 1
                    End If
                End If

                Checked = Nothing
                gridEducator.GetText(5, counter, Checked)
                If Checked <> "" Then
                    ' The row's ID is passed to DeleteRec three times, once each for the
                    ' information, training and qualification-type tables.
                    If Checked = 1 Then
                        Checked = Nothing
                        'We must delete the edcuator details
                        Msg = "tbl_Educator_information"
                        Dim fldno As Short = 14
                        Dim fldvalue As String = vIDNumber
                        DeleteRec(Msg, fldno, fldvalue)

                        ' Msg and fldvalue swap roles here: fldvalue carries the table name and
                        ' Msg carries the ID. This keeps the table, number, value order of the
                        ' first call.
                        fldvalue = "tbl_Educator_Training"
                        fldno = 13
                        Msg = vIDNumber
                        DeleteRec(fldvalue, fldno, Msg)

                        Msg = "tbl_Educator_QualificationTypes"
                        fldno = 13
                        fldvalue = vIDNumber
                        DeleteRec(Msg, fldno, fldvalue)

                        rowcounter = rowcounter + 1
                    End If
                End If
                counter = counter + 1
            Loop
            ' Only this grid is refilled after deletes.
            GetEducators()
        Catch myerror As Exception
            Msg = "frmInactiveEducators"
            ErrorMessage(Msg, Err.Description, "Delete Routine", Err.Number)
            Exit Sub


        End Try

    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Dispose()
    End Sub

    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click
        Dim p1 As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Try
            vIDNumber = Nothing
            gridEducator.GetText(2, 1, vIDNumber)
            ' Printing is offered only when row 1 has an ID, since GetEducators fills rows from 1
            ' downward. The dialog only confirms the action, and the grid prints its own sheet.
            If vIDNumber <> "" Then
                Dim pd As New Printing.PrintDocument
                Dim ppd As New PrintDialog
                ppd.Document = pd

                If ppd.ShowDialog() = DialogResult.OK Then
                    'proceed With printing.
                    gridEducator.PrintSheet()

                ElseIf DialogResult.Cancel Then
                    'do nothing
                    Exit Sub
                End If
            Else
                MsgBox("There are no records to print.")
            End If
        Catch myerror As Exception
            ErrorMessage("frmInactiveEducators", Err.Description, "Print Routine", Err.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Opens help with the source key SelectEducator, shown without blocking this form, and then
    ''' drops the local reference.
    ''' </summary>
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        Dim helpForm As New frmHelp

        With helpForm
            .FormSource = "SelectEducator"
            .Show()
        End With
        helpForm = Nothing
    End Sub
End Class
