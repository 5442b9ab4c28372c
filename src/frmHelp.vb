''' <summary>
''' Shows a help page in a read-only text box, with the content chosen by a source key that the
''' caller sets through FormSource before the form loads. On Load, the key picks one of four private
''' routines, and that routine fills txtHelp with a fixed block of instructions. The Load handler
''' also sets a matching title. The key is read only at Load, so changing it after the form is shown
''' does not change what is displayed. Done closes the form.
''' </summary>
Public Class frmHelp
    Private m_source As String

    Private Sub frmHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting both ReadOnly and Enabled to False keeps the user from editing the text or
        ' giving the box focus, so the help text stays as generated.
        txtHelp.ReadOnly = True
        txtHelp.Enabled = False

        ' The key must already be set through FormSource when Load fires. If it is unset or
        ' matches none of these cases, the text box stays empty and lblTitle keeps its designer
        ' text.
        Select Case m_source
            Case "SelectDatabase"
                ' Each branch fills the text first and then sets the title. The two steps are
                ' independent, so swapping their order would not change the result.
                PrintSelectdatabasehelp()
                lblTitle.Text = "Startup Help"

            ' The "DataCaptured" key leads to the administration help, not a page about captured
            ' data. Callers must pass this exact string to get the user-management and
            ' centre-deletion text.
            Case "DataCaptured"
                Administrationhelp()
                lblTitle.Text = "Help for Administration Section"

            Case "SelectEducator"
                SelectEducatorhelp()
                lblTitle.Text = "Help on the Educator Information Section"
            Case "SelectSatellite"
                SelectSatellitehelp()
                lblTitle.Text = "Help on the Satellite Information Section"
        End Select
    End Sub

    Private Sub cmdDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDone.Click
        ' This only closes the form. It sets no return value, so a caller using ShowDialog gets no
        ' distinct result from this button.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the stored key typed as Object, so callers comparing it to a string must convert it
    ''' or rely on late binding.
    ''' </summary>
    Public ReadOnly Property FromSource() As Object
        Get
            Return m_source
        End Get
    End Property

    ''' <summary>
    ''' Write-only setter for the key that Load switches on. It must be set before the form is first
    ''' shown, because nothing here reloads the text afterwards.
    ''' </summary>
    Public WriteOnly Property FormSource As String
        Set(value As String)
            ' Only the field is stored here. The help text is built later, in the Load handler.
            m_source = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the startup help, which is the only page that contains a value known only at run
    ''' time.
    ''' </summary>
    Private Sub PrintSelectdatabasehelp()
        ' Application.StartupPath is inserted when this runs, so the page shows the folder the
        ' executable started from. A double vbNewLine between items leaves a blank line between
        ' paragraphs in the multi-line box.
        txtHelp.Text = " 1. General Details: " & vbNewLine & _
                                       " After installing the programme the default path to the database is" & vbNewLine & vbNewLine _
                                       & Application.StartupPath & vbNewLine & vbNewLine _
                                       & " 2. How to start the programme:" & vbNewLine & vbNewLine _
                                       & " * Select the Province, Data Year and the Database path." & vbNewLine & vbNewLine _
                                       & " * Click on <continue> to proceed to login screen. " & vbNewLine & vbNewLine _
                                       & " Login Screen:" & vbNewLine & vbNewLine _
                                       & " Please supply your Username and Password as required by the system. Below find the default login credentials." & vbNewLine & vbNewLine _
                                       & " Username:     administrator " & vbNewLine & vbNewLine _
                                       & " Password:     admin " & vbNewLine & vbNewLine _
                                       & " * Click on <OK> to proceed to capturing tool main menu. " & vbNewLine & vbNewLine _
                                       & " * Please select a centre  from the list and click on the General Information, Student Information or Staff Information section to view,edit or capture the information." & vbNewLine & vbNewLine _
                                       & " 3. How to exit the programme:" & vbNewLine & vbNewLine _
                                       & " * Click on the <Exit Programme> Button." & vbNewLine & vbNewLine _
                                       & " 4. Navigation:" & vbNewLine & vbNewLine _
                                       & " * Use the following Buttons to move between forms." & vbNewLine & vbNewLine _
                                       & " * Click <Next Page> button to move to the next form. " & vbNewLine & vbNewLine _
                                       & " * Click <Previous Page> button to move to the previous form. " & vbNewLine & vbNewLine _
                                       & " * Click on <Menu or Main Menu> to return to the main menu. "
    End Sub

    ''' <summary>
    ''' Fixed text covering user management and centre deletion, used for the "DataCaptured" key.
    ''' </summary>
    Private Sub Administrationhelp()

        ' Items are joined with a double vbNewLine, as on the other pages, so that they appear as
        ' separate paragraphs.
        txtHelp.Text = "1. User Management  : " & vbNewLine & vbNewLine & _
                                       "* Click on the User Management Button to maintain Users. " & vbNewLine & vbNewLine & _
                                       "* Click on the Add New User Button to add a User. " & vbNewLine & vbNewLine & _
                                       "* Select a User then click on the Edit User/Password Button to edit an existing User password. " & vbNewLine & vbNewLine & _
                                       "* When you finished setting the User's rights, you can save on the Save User's rights Button. " & vbNewLine & vbNewLine & _
                                       "* Select a User then click on the Delete User Button to Delete an existing User. " & vbNewLine & vbNewLine & _
                                       "* Click on the Done Button to exit the screen. " & vbNewLine & vbNewLine & _
                                       "2. Deleting a Centre: " & vbNewLine & vbNewLine & _
                                       "* Select the Centre then click the Delete Centre Button. " & vbNewLine & vbNewLine & _
                                       "* Click on the Print Page Button to print the reports. " & vbNewLine & vbNewLine & _
                                       "* Click on the Close Button to exit the screen." & vbNewLine & vbNewLine & _
                                       "* Click on the Main Menu Button to return to the Main Menu. "
    End Sub

    ''' <summary>
    ''' Fixed text for the staff section, chosen by the "SelectEducator" key. It steps through
    ''' adding, viewing, qualifications, teaching load, ID update and removal.
    ''' </summary>
    Private Sub SelectEducatorhelp()

        ' The piece that is only two spaces, followed by line breaks, makes a visual gap between
        ' the numbered steps and the closing navigation notes.
        txtHelp.Text = "1. Adding a Staff Member : " & vbNewLine & vbNewLine & _
                                       "* Click on the Add New Staff member button to add a new educator. " & vbNewLine & vbNewLine & _
                                       " 2. Staff General Details: " & vbNewLine & vbNewLine & _
                                       "* Select a staff member and click on the Staff General Details to view an existing staff member's information." & vbNewLine & vbNewLine & _
                                       " 3. Staff Qualifications: " & vbNewLine & vbNewLine & _
                                       "* Select a Staff member then click on the Staff Qualifications button to allocate qualification types to the staff member. " & vbNewLine & vbNewLine & _
                                       " 4. Staff Teaching Load: " & vbNewLine & vbNewLine & _
                                       "* Select a Staff member then click on the Staff Teaching Load button to add subjects/learning areas taught by the staff member.  " & vbNewLine & vbNewLine & _
                                       " 5.Updating Staff ID:" & vbNewLine & vbNewLine & _
                                       "* Select a Staff member then click on the Update Staff ID button. " & vbNewLine & vbNewLine & _
                                       " 6. Remove a Staff Member:" & vbNewLine & vbNewLine & _
                                       "* Select a staff member then click on the Remove Staff button." & vbNewLine & vbNewLine & _
                                       "  " & vbNewLine & vbNewLine & _
                                       "* Click on the Previous page to return to the previous page. " & vbNewLine & vbNewLine & _
                                       "* Click on the Print Staff List button to print the Staff List. " & vbNewLine & vbNewLine & _
                                       "* Click on the Main Menu Button to return to the Main Menu. "
    End Sub
    ''' <summary>
    ''' Fixed text for the satellite section, chosen by the "SelectSatellite" key. It follows the
    ''' same layout as the staff page but has three numbered steps.
    ''' </summary>
    Private Sub SelectSatellitehelp()

        ' It uses the same separator pattern as the staff page: a spacer piece divides the
        ' numbered steps from the navigation notes at the end.
        txtHelp.Text = "1. Adding a Satellite : " & vbNewLine & vbNewLine & _
                                       "* Click on the Add New Satellite button to add a new satellite centre. " & vbNewLine & vbNewLine & _
                                       " 2. Satellite General Details: " & vbNewLine & vbNewLine & _
                                       "* Select a satellite centre and click on the Satellite General Details to view an existing satellite's information." & vbNewLine & vbNewLine & _
                                       " 3. Remove a Satellite:" & vbNewLine & vbNewLine & _
                                       "* Select a satellite then click on the Remove Satellite button." & vbNewLine & vbNewLine & _
                                       "  " & vbNewLine & vbNewLine & _
                                       "* Click on the Previous page to return to the previous page. " & vbNewLine & vbNewLine & _
                                       "* Click on the Print Satellite List button to print the Satellite List. " & vbNewLine & vbNewLine & _
                                       "* Click on the Main Menu Button to return to the Main Menu. "
    End Sub
End Class
