' Shows message boxes for the application. XMsgBox installs a CBT hook on the current thread and
' then calls MsgBox. When the dialog window activates, the hook finds the dialog's first Static
' control and puts a caller-supplied icon or animated cursor on it. The hook reads pHook, phIcon
' and pAniIcon, so XMsgBox must set them before MsgBox runs. The remaining routines wrap
' MessageBox.Show with fixed captions and icons, and some turn a Yes/No answer into a Boolean.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module modExtendedMsgBox

    '--------------------------------------------------------
    '       DIM Section
    '--------------------------------------------------------

    Private Const WH_CBT As Integer = 5
    ''' <summary>
    ''' With a CBT hook, code 5 reports that a window is about to be activated, and wParam carries
    ''' that window's handle.
    ''' </summary>
    Private Const HCBT_ACTIVATE As Integer = 5
    Private Const STM_SETICON As Integer = &H170&
    ''' <summary>
    ''' Standard dialog boxes, including the one MsgBox creates, have this window class, so
    ''' activations of other windows are ignored.
    ''' </summary>
    Private Const MODAL_WINDOW_CLASSNAME As String = "#32770"
    Private Const SS_ICON As Integer = &H3
    Private Const WS_VISIBLE As Integer = &H10000000
    Private Const WS_CHILD As Integer = &H40000000
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const STM_SETIMAGE As Integer = &H172
    Private Const IMAGE_CURSOR As Integer = 2

    ''' <summary>
    ''' Hook handle from SetWindowsHookEx, used later by CallNextHookEx and UnhookWindowsHookEx.
    ''' </summary>
    Private pHook As Integer
    ''' <summary>
    ''' Icon handle for the hook to apply; 0 means no custom icon.
    ''' </summary>
    Private phIcon As Integer
    ''' <summary>
    ''' Path of an animated cursor file for the hook to show; an empty string means none.
    ''' </summary>
    Private pAniIcon As String

    '------------------------------------------------- 
    ' Structure for storing animated Cursor Images
    '------------------------------------------------- 
    Structure ANICURSOR
        ''' <summary>
        ''' AniDestroy zeroes each handle only after it has been released successfully.
        ''' </summary>
        Dim m_hCursor As Integer
        Dim m_hWnd As Integer
    End Structure

    '--------------------------------------------------------
    ' APIs for setting up MsgBox API Hook
    '--------------------------------------------------------
    Private Delegate Function HookProc(ByVal CodeNo As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Held here so the delegate that Windows calls is not collected while the hook is installed.
    ''' </summary>
    Private pHookProc As HookProc = AddressOf MsgBoxHookProc
    ''' <summary>
    ''' The last argument is the current thread id, so only windows on this thread reach the hook.
    ''' </summary>
    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As HookProc, ByVal hmod As Integer, ByVal dwThreadID As Integer) As Integer
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hHook As Integer, ByVal CodeNo As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer
    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Private Declare Function GetCurrentThreadId Lib "KERNEL32" () As Integer
    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal ParenthWnd As Integer, ByVal ChildhWnd As Integer, ByVal ClassName As String, ByVal Caption As String) As Integer

    '--------------------------------------------------------
    ' APIs for putting Icons on static Labels of MsgBoxes
    '--------------------------------------------------------
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    '--------------------------------------------------------
    ' APIs for loading animated Cursor Images
    '--------------------------------------------------------
    Private Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal lpFileName As Object) As Integer
    Private Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function CreateWindowEx Lib "user32" Alias "CreateWindowExA" (ByVal dwExStyle As Integer, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hwndParent As Integer, ByVal hMenu As Integer, ByVal hInstance As Integer, ByRef lpParam As Object) As Integer
    Private Declare Function DestroyWindow Lib "user32" Alias "DestroyWindow" (ByVal hwnd As Integer) As Integer
    Private Declare Function DestroyCursor Lib "user32" Alias "DestroyCursor" (ByVal hCursor As Integer) As Boolean
    Private Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal hwnd As Integer) As Integer

    Public Function XMsgBox(ByVal Message As String, Optional ByVal MBoxStyle As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "", Optional ByVal hIcon As Integer = 0, Optional ByVal AniIcon As String = "") As MsgBoxResult
        ' MsgBox blocks until the dialog closes, and the dialog activates inside that call, so the
        ' hook must be in place first.
        pHook = SetWindowsHookEx(WH_CBT, pHookProc, VB6.GetHInstance.ToInt32, GetCurrentThreadId)
        ' The hook procedure has a fixed signature, so its inputs travel through module fields.
        phIcon = hIcon
        pAniIcon = AniIcon
        ' This is an integer Or, so the result is nonzero when either a path or an icon handle is
        ' given; with "" and 0 it is 0 and the style is left unchanged.
        If Len(AniIcon) Or phIcon Then
            ' The other icon flags are cleared and Information is forced, so the dialog has an
            ' icon Static control for the hook to replace. For example, YesNo (4) Or Question (32)
            ' = 36 is cleared to 4 and becomes 68.
            MBoxStyle = MBoxStyle And Not MsgBoxStyle.Critical
            MBoxStyle = MBoxStyle And Not MsgBoxStyle.Exclamation
            MBoxStyle = MBoxStyle And Not MsgBoxStyle.Question
            MBoxStyle = MBoxStyle Or MsgBoxStyle.Information
        End If
        XMsgBox = MsgBox(Message, MBoxStyle, Title)
    End Function

    Private Function MsgBoxHookProc(ByVal CodeNo As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim FormHwnd As Integer
        Dim StaticHwnd As Integer
        Dim m_AniStuff As ANICURSOR
        Dim ClassNameLen As Integer
        Dim ClassName As String

        ' Other hooks in the chain are called first, and their result is returned whatever this
        ' hook does.
        MsgBoxHookProc = CallNextHookEx(pHook, CodeNo, wParam, lParam)

        If CodeNo = HCBT_ACTIVATE Then
            FormHwnd = wParam
            ' The buffer holds 32 characters; GetClassName returns how many it copied, and Left
            ' drops the padding.
            ClassName = Space(32)
            ClassNameLen = GetClassName(FormHwnd, ClassName, 32)
            ' Any other window leaves the hook installed, so it waits for the next activation.
            If Left(ClassName, ClassNameLen) <> MODAL_WINDOW_CLASSNAME Then GoTo ExitHere
            If phIcon Or Len(pAniIcon) Then
                ' With a child argument of 0, FindWindowEx returns the first Static child, which
                ' is taken to be the icon control. StaticHwnd stays 0 when there is nothing to
                ' apply.
                StaticHwnd = FindWindowEx(FormHwnd, 0, "Static", vbNullString)
            End If
            If phIcon Then
                ' STM_SETICON swaps the control's image for the supplied icon.
                SendMessage(StaticHwnd, STM_SETICON, phIcon, 0)
            End If
            If Len(pAniIcon) Then
                ' m_AniStuff is a fresh local, so the handles it receives are not kept after the
                ' hook returns. The cursor window is placed at 0,0 inside the icon control.
                Call AniCreate(m_AniStuff, pAniIcon, StaticHwnd, 0, 0)
            End If
            ' Unhooking after the first dialog activation leaves later windows on this thread
            ' untouched.
            UnhookWindowsHookEx(pHook)
        End If
ExitHere:
    End Function

    ''' <summary>
    ''' Releases whatever the structure already holds, loads the cursor, and shows it in a new child
    ''' Static window at x,y relative to hwndParent.
    ''' </summary>
    Public Sub AniCreate(ByRef m_AniStuff As ANICURSOR, ByRef sAniName As String, ByRef hwndParent As Integer, ByRef x As Integer, ByRef y As Integer)
        AniDestroy(m_AniStuff)
        ' A result of 0 means the file could not be loaded, and then no window is created.
        m_AniStuff.m_hCursor = LoadCursorFromFile(sAniName)

        If m_AniStuff.m_hCursor Then
            ' The window starts with zero size; an SS_ICON static sizes itself to its image, and
            ' SetWindowPos then moves it while keeping that size and its z-order.
            m_AniStuff.m_hWnd = CreateWindowEx(0, "Static", "", WS_VISIBLE Or WS_CHILD Or SS_ICON, 20, 20, 0, 0, hwndParent, 0, VB6.GetHInstance.ToInt32, Nothing)

            If m_AniStuff.m_hWnd Then
                SendMessage(m_AniStuff.m_hWnd, STM_SETIMAGE, IMAGE_CURSOR, m_AniStuff.m_hCursor)
                SetWindowPos(m_AniStuff.m_hWnd, 0, x, y, 0, 0, SWP_NOSIZE Or SWP_NOZORDER)
            Else
                ' If the window cannot be created, the cursor is released so it is not left
                ' without an owner.
                DestroyCursor(m_AniStuff.m_hCursor)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Can be called on a zeroed structure, because a zero cursor handle is skipped and IsWindow(0)
    ''' is false.
    ''' </summary>
    Public Sub AniDestroy(ByRef m_AniStuff As ANICURSOR)
        If m_AniStuff.m_hCursor Then
            If DestroyCursor(m_AniStuff.m_hCursor) Then m_AniStuff.m_hCursor = 0
        End If

        If IsWindow(m_AniStuff.m_hWnd) Then
            If DestroyWindow(m_AniStuff.m_hWnd) Then m_AniStuff.m_hWnd = 0
        End If
    End Sub

    '------------------------------------------------------
    '   GLOBAL SUBROUTINE WHICH SHOWS A MSGBOX WITH AN INFORMATION ICON
    '------------------------------------------------------
    Public Sub UserMessage(ByRef message As String)

        ' Shows the message with the caption "User Message" and an information icon; nothing is
        ' returned.
        System.Windows.Forms.MessageBox.Show(message, "User Message", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

    End Sub

    '------------------------------------------------------
    '   GLOBAL SUBROUTINE WHICH SHOWS A MSGBOX WITH AN QUESTION ICON.
    '   RETURN A BOOLEAN VALUE DEPENDING ON WHAT THE USER CHOOSES ON IT
    '------------------------------------------------------
    Public Function UserQuestion(ByRef message As String) As Boolean
        Dim Ans As Integer

        ' Starts as True, and only a No answer changes it; the DialogResult value is compared
        ' numerically with vbNo.
        UserQuestion = True
        Ans = System.Windows.Forms.MessageBox.Show(message, "User Question?", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
        If Ans = vbNo Then UserQuestion = False

    End Function


    '------------------------------------------------------
    '   GLOBAL SUBROUTINE WHICH SHOWS A MSGBOX WITH A STOP ICON.
    '   RETURN A BOOLEAN VALUE DEPENDING ON WHAT THE USER CHOOSES ON IT
    '-------------------------------------------- ''-----------
    Public Function UserWarning(ByRef message As String) As Boolean
        Dim Ans As Integer

        UserWarning = True
        ' Hand is the stop icon. As in UserQuestion, any answer except No returns True.
        Ans = System.Windows.Forms.MessageBox.Show(message, "User Warning", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Hand)

        If Ans = vbNo Then UserWarning = False

    End Function

    '------------------------------------------------------
    '   GLOBAL SUBROUTINE WHICH SHOWS A MSGBOX WITH AN INFORMATION ICON
    '------------------------------------------------------
    Public Sub DataSaved()

        ' Asterisk shows the same icon as Information.
        System.Windows.Forms.MessageBox.Show("Your Information has been Saved.", "Data Saved", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)

    End Sub

    '------------------------------------------------------
    '   GLOBAL SUBROUTINE WHICH SHOWS EXPLANATION OF INCURRED ERROR
    '   INCURRED ERROR NUMBER MUST NOT BE ZERO
    '   TO USED IT SIMPLY CALL ON THE ERRORHANDLER SECTION OF ANY SUBROUTINE
    '------------------------------------------------------
    Public Sub ErrorMessage(ByRef location As String, ByRef description As String, ByRef procedure As String, ByRef Num As Double)
        Dim MsgString As String
        ' The text shows the description first, then the location and the procedure.
        MsgString = "Error Description: " & description & vbCrLf & "Location: " & location & vbCrLf & "Procedure: " & procedure
        ' The error number goes into the caption, so Num 13 gives "Error : 13".
        System.Windows.Forms.MessageBox.Show(MsgString, "Error : " & Num, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
    End Sub

End Module
