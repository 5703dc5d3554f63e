''' <summary>
''' Windows API の宣言
''' </summary>
Module API

    ''' <summary>
    ''' Values passed as uCmd to GetWindow: GW_CHILD gives the first child of a window, and
    ''' GW_HWNDNEXT gives the window below it in Z order. Children are walked by taking GW_CHILD
    ''' once and then GW_HWNDNEXT until the result is 0.
    ''' </summary>
    Public Enum WINDOW_GW As Integer
        GW_HWNDNEXT = 2
        GW_CHILD = 5
    End Enum

    ''' <summary>
    ''' Repeats the GW_HWNDNEXT value in its own enum so that GetNextWindow, declared below as an
    ''' alias of GetWindow, takes a separate flag type.
    ''' </summary>
    Public Enum GET_WINDOW As Integer
        GW_HWNDNEXT = 2
    End Enum

    Public Enum WINDOW_MESSAGE As Integer
        ''' <summary>
        ''' WM_CLOSE sent through SendMessage asks a window to close as its close box would, and
        ''' SendMessage waits until the target's window procedure returns.
        ''' </summary>
        WM_CLOSE = &H10
    End Enum

    ''' <summary>
    ''' Values for SetWindowPos's hWndInsertAfter: -1 keeps the window above all non-topmost
    ''' windows, and -2 puts it back among them.
    ''' </summary>
    Public Enum WINDOW_POS As Integer
        TOPMOST = -1
        NOTOPMOST = -2
    End Enum

    Public Enum WINDOW_SWP As Integer
        ''' <summary>
        ''' When NOSIZE and NOMOVE are combined with Or, SetWindowPos ignores X, Y, cx and cy and
        ''' changes only the Z order.
        ''' </summary>
        NOSIZE = &H1
        NOMOVE = &H2
    End Enum

    ''' <summary>
    ''' SystemParametersInfo actions that switch the monitor's low-power and power-off phases, with
    ''' the on or off setting given in uParam. The SPIF flags write the change to the user profile
    ''' and broadcast WM_SETTINGCHANGE.
    ''' </summary>
    Public Const SPI_SETLOWPOWERACTIVE As Integer = 85
    Public Const SPI_SETPOWEROFFACTIVE As Integer = 86
    Public Const SPIF_UPDATEINIFILE As Integer = &H1
    Public Const SPIF_SENDWININICHANGE As Integer = &H2

    '--user32--
    Public Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    ''' <summary>
    ''' As VB Declare strings, lpClassName and lpString are buffers filled in by the call. The
    ''' caller passes a string already at least nMaxCount characters long and cuts it at the
    ''' returned character count.
    ''' </summary>
    Public Declare Auto Function GetClassName Lib "user32" (ByVal hWnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Auto Function GetWindowText Lib "user32" (ByVal hWnd As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function GetForegroundWindow Lib "user32" () As Integer
    Public Declare Function GetWindow Lib "user32" (ByVal hWnd As Integer, ByVal uCmd As WINDOW_GW) As Integer
    Public Declare Function GetNextWindow Lib "user32" Alias "GetWindow" (ByVal hWnd As Integer, ByVal wFlag As GET_WINDOW) As Integer
    Public Declare Function IsWindowEnabled Lib "user32" (ByVal hWnd As Integer) As Integer
    Public Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As Integer, ByVal wMsg As WINDOW_MESSAGE, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Unlike the other window calls here, this one takes the handle as IntPtr, so a form's Handle
    ''' can be passed directly.
    ''' </summary>
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As WINDOW_POS, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As WINDOW_SWP) As Integer
    Public Declare Auto Function SystemParametersInfo Lib "user32" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As String, ByVal fuWinIni As Integer) As Integer

    '--kernel32--
    Public Declare Ansi Function GetShortPathNameA Lib "kernel32" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer

    '--wininet--
    Public Declare Auto Function InternetOpen Lib "wininet" (ByVal sAgent As String, ByVal lAccessType As Integer, ByVal sProxyName As String, ByVal sProxyBypass As String, ByVal lFlags As Integer) As Integer
    ''' <summary>
    ''' Returns 0 on failure. Otherwise InternetReadFile reads the handle in chunks until
    ''' lNumberOfBytesRead comes back 0, and each handle from InternetOpen and InternetOpenUrl is
    ''' released with InternetCloseHandle.
    ''' </summary>
    Public Declare Auto Function InternetOpenUrl Lib "wininet" (ByVal hInternetSession As Integer, ByVal sUrl As String, ByVal sHeaders As String, ByVal lHeadersLength As Integer, ByVal lFlags As Integer, ByVal lContext As Integer) As Integer
    Public Declare Function InternetReadFile Lib "wininet" (ByVal hFile As Integer, ByVal sBuffer() As Byte, ByVal lNumBytesToRead As Integer, ByRef lNumberOfBytesRead As Integer) As Integer
    ''' <summary>
    ''' The option value is passed ByRef as one Integer, which suits DWORD options such as timeouts,
    ''' with lBufferLength 4.
    ''' </summary>
    Public Declare Function InternetSetOption Lib "wininet" Alias "InternetSetOptionA" (ByVal hInternet As Integer, ByVal lOption As Integer, ByRef sBuffer As Integer, ByVal lBufferLength As Integer) As Integer
    Public Declare Function InternetCloseHandle Lib "wininet" (ByVal hInet As Integer) As Integer

End Module
