' Shows a message box centred over Form1 by hooking window activation on the calling thread.
' MsgboxCH installs a WH_CBT hook whose procedure is HookProc, stores its handle in the shared
' hHook, then calls MsgBox. When the box is activated, CenterOnForm1 measures Form1 and the box,
' moves the box so their centres line up, and removes the hook through hHook. hHook must therefore
' be set before MsgBox runs, and each call installs a fresh hook.
Option Strict Off
Option Explicit On

Module Module1_PrintSet
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Public Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer


    Public Const GWL_HINSTANCE As Integer = (-6)
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_NOACTIVATE As Integer = &H10

    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function GetCurrentThreadId Lib "kernel32" () As Integer
    Public Const HCBT_ACTIVATE As Integer = 5
    Public Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As HookCallback, ByVal hmod As Integer, ByVal dwThreadId As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    Public Const WH_CBT As Integer = 5
    Public hHook As Integer
    ' Held here so that the callback is not collected while the hook is installed.
    Private HookProc As HookCallback = AddressOf CenterOnForm1
    Delegate Function HookCallback(ByVal nCode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' For HCBT_ACTIVATE, wParam is the handle of the window being activated, here the message box,
    ''' and that handle is the one measured and moved.
    ''' </summary>
    Function CenterOnForm1(ByVal nCode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim WIN_CENTER As RECT, A_W_RECT As RECT
        Dim W_POS_X As Integer, W_POS_Y As Integer

        FindWindow(vbNullString, Form1.Text)

        ' Any other code returns 0 without moving anything, and the hook stays installed.
        If nCode <> HCBT_ACTIVATE Then Exit Function

        GetWindowRect(Form1.Handle.ToInt32(), WIN_CENTER)
        GetWindowRect(wParam, A_W_RECT)
        ' Centre of Form1 minus half the box size; e.g. Form1 Left 100 and Right 500 with a box
        ' 200 wide give 100 + 200 - 100 = 200. The divisions yield Double values that are rounded
        ' back to Integer on assignment.
        W_POS_X = (WIN_CENTER.Left + ((WIN_CENTER.Right - WIN_CENTER.Left) / 2)) - ((A_W_RECT.Right - A_W_RECT.Left) / 2)
        W_POS_Y = (WIN_CENTER.Top + ((WIN_CENTER.Bottom - WIN_CENTER.Top) / 2)) - ((A_W_RECT.Bottom - A_W_RECT.Top) / 2)
        ' SWP_NOSIZE makes the zero width and height ignored, SWP_NOZORDER ignores the
        ' insert-after handle 0, and SWP_NOACTIVATE keeps the move from activating the window.
        SetWindowPos(wParam, 0, W_POS_X, W_POS_Y, 0, 0, SWP_NOACTIVATE Or SWP_NOZORDER Or SWP_NOSIZE)
        ' Unhooking after the first activation means only one window per MsgboxCH call is moved.
        UnhookWindowsHookEx(hHook)

    End Function


    Public Function MsgboxCH(ByVal Prompt As String, ByVal Buttons As Integer) As Integer
        Dim hInstance As Integer
        Dim tid As Integer

        hInstance = GetWindowLong(Form1.Handle.ToInt32, GWL_HINSTANCE)

        tid = GetCurrentThreadId()

        ' The hook covers this thread only, so the MsgBox below is what reaches CenterOnForm1.
        hHook = SetWindowsHookEx(WH_CBT, HookProc, hInstance, tid)

        ' MsgBox blocks until a button is pressed and returns its result unchanged; the box is
        ' activated during this call, which is when CenterOnForm1 runs.
        MsgboxCH = MsgBox(Prompt, Buttons)

    End Function

End Module
