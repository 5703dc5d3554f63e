''' <summary>
''' Collects helpers for the host environment: a single-instance check, OS and .NET Framework
''' version detection, monitor power and shutdown, launching files or editors, finding browser
''' install folders, and checking the Path environment variable. Most values come from the registry
''' through the RegistryGet_ and Registry_ helpers, with Environment and Process as fallbacks.
''' Windows_GetVersion is the one routine that writes shared state: it sets Windows10_WidthDiff to
''' -14 on version 10 or later, so that field reads 0 until it has run. Windows_GetVersionCode wraps
''' it, and the Edge branches of GetAppFolder and GetAppExeName depend on that code. DispByEditor
''' and callers elsewhere start programs through LaunchApplication_by_File.
''' </summary>
Friend Module MySys

    '２重起動禁止
    Public Sub ForbiddenMultiStartUp(Optional ByVal FlgErr As Boolean = True)
        Dim oPro() As Process
        ' The match is by process name only, so the list includes this process itself, and any
        ' other process with the same name counts as a second instance.
        oPro = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
        'チェック実行
        If oPro.Length > 1 Then
            'メッセージ表示
            If FlgErr = True Then
                ' After the optional message, End stops the whole application at once, so no
                ' caller code after this Sub runs when a second instance is found.
                MsgBox("本アプリケーションは、既に起動しています。", MsgBoxStyle.Exclamation)
            End If
            End
        End If
    End Sub

    '現在windows 10かどうかを判断するために、WidthDiffを定義しておく（#9702）
    Public Windows10_WidthDiff As Integer = 0

    '●Windows OSバージョン取得Ver2
    Public Function Windows_GetVersion(Optional ByRef Major As Integer = 0, Optional ByRef Minor As Integer = 0, Optional ByRef Build As Integer = 0, Optional ByRef Architecture As String = "") As String
        Dim bufGetVer As String = ""
        Dim FlgRegErr As Boolean = False
        Dim KeyName As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        ' The same FlgRegErr flag is passed to all three reads; the code below does not check it
        ' and instead judges each value itself.
        Dim int_Major As Integer = RegistryGet_DWORD(HKEY_LOCAL_MACHINE, KeyName, "CurrentMajorVersionNumber", FlgRegErr)
        Dim int_Minor As Integer = RegistryGet_DWORD(HKEY_LOCAL_MACHINE, KeyName, "CurrentMinorVersionNumber", FlgRegErr)
        Dim str_Build As String = RegistryGet_SZ(HKEY_LOCAL_MACHINE, KeyName, "CurrentBuild", FlgRegErr)
        ' A major number of 0 from the registry is treated as missing, and both Major and Minor
        ' then come from Environment.OSVersion instead.
        If (int_Major <> 0) Then
            Major = int_Major
            Minor = int_Minor
        Else
            Major = Environment.OSVersion.Version.Major
            Minor = Environment.OSVersion.Version.Minor
        End If
        ' The build is kept as text in the registry, so it is converted only when numeric;
        ' otherwise the Environment value is used.
        If IsNumeric(str_Build) Then
            Build = str_Build
        Else
            Build = Environment.OSVersion.Version.Build
        End If
        If Environment.Is64BitOperatingSystem Then
            Architecture = "x64"
        Else
            Architecture = "x86"
        End If
        ' Major and Minor are joined as text, e.g. 6 and 3 give "6.3" and then 6.3F. Val reads the
        ' "." whatever the culture's decimal separator is.
        Select Case CSng(Val(Major & "." & Minor))
            ' Cases are tested in order, so a value between the listed ones, such as 6.4 or 7.0,
            ' reaches Case Else and gives "Windows Unknown".
            Case Is <= 6.0F
                bufGetVer = "Legacy Windows"
            Case 6.1F
                bufGetVer = "Windows 7"
            Case 6.2F
                bufGetVer = "Windows 8"
            Case 6.3F
                bufGetVer = "Windows 8.1"
            Case 10.0F
                bufGetVer = "Windows 10"
                '現在windows 10かどうかを判断するために、WidthDiffを定義しておく（#9702）
                Windows10_WidthDiff = -14
            ' Windows10_WidthDiff is only ever set here and in the case above; it is never reset
            ' to 0 by this function.
            Case Is > 10.0F
                bufGetVer = "Windows 10 Later"
                '現在windows 10かどうかを判断するために、WidthDiffを定義しておく（#9702）
                Windows10_WidthDiff = -14
            Case Else
                bufGetVer = "Windows Unknown"
        End Select
        ' For example Major 10, Minor 0, Build 19045 on a 64-bit OS gives "Windows 10(x64)
        ' 10.0.19045".
        Return bufGetVer & "(" & Architecture & ") " & Major & "." & Minor & "." & Build
    End Function

    '●Windows OSバージョン取得Ver2
    Public Function Windows_GetVersionCode() As Single
        Dim Major As Single
        Dim Minor As Single

        ' The Single locals bind to the Integer ByRef parameters, and VB copies the results back
        ' after the call; the call also updates Windows10_WidthDiff.
        Call Windows_GetVersion(Major, Minor)

        ' CInt rounds to a whole number: 6 and 3 give "6.3" and then 6, while 10 and 0 give 10, so
        ' callers comparing with 10.0 only see whole numbers.
        Return CInt(Val(Major & "." & Minor))
    End Function

    'モニター電源制御
    '   Flg=(0:OFF/1:ON)
    ':WinNT4.0以降
    Public Sub Windows_MonitorPower(ByVal Flg As Boolean)
        ' pvParam stays 0 when Flg is False and becomes 1 when it is True; the same value is
        ' applied to both settings below.
        Dim pvParam As Integer
        'SPI_SETLOWPOWERACTIVE     = 85&
        'SPI_SETPOWEROFFACTIVE     = 86&
        If (Flg) Then pvParam = 1
        ' The flags make Windows write the setting to the user profile and broadcast the change to
        ' running windows.
        Call SystemParametersInfo(SPI_SETLOWPOWERACTIVE, pvParam, Nothing, SPIF_SENDWININICHANGE Or SPIF_UPDATEINIFILE)
        Call SystemParametersInfo(SPI_SETPOWEROFFACTIVE, pvParam, Nothing, SPIF_SENDWININICHANGE Or SPIF_UPDATEINIFILE)
    End Sub

    'Windowsシャットダウン
    Public Sub Windows_Shutdown()
        ' The -t 0 switch shuts down with no delay, and the console window is hidden.
        Call Shell("shutdown -s -t 0", AppWinStyle.Hide)
    End Sub

    '.netframewrok　Ver4以降バージョン
    Public Function DotNetFramework_GetVersion() As String
        Dim Path As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"
        Dim FlgRegErr As Boolean = False
        ' The Release DWORD under the v4\Full key is mapped to a version name below; any failed
        ' read gives "x.x.x".
        Dim chkver As Integer = RegistryGet_DWORD(HKEY_LOCAL_MACHINE, Path, "Release", FlgRegErr) '.NET FrameWork バージョン
        '4.5以降で有る事のチェック
        If FlgRegErr = False Then
            '4.5以降で有る場合
            Select Case chkver
                ' Ranges are checked from the highest down and do not overlap; for example 461808
                ' falls into the 4.7.2 range, and anything below 378675 gives "x.x.x".
                Case Is >= 528040
                    DotNetFramework_GetVersion = "4.8.0 or later"
                Case 461808 To 528039
                    DotNetFramework_GetVersion = "4.7.2"
                Case 461308 To 461807
                    DotNetFramework_GetVersion = "4.7.1"
                Case 460798 To 461307
                    DotNetFramework_GetVersion = "4.7"
                Case 394802 To 460797
                    DotNetFramework_GetVersion = "4.6.2"
                Case 394254 To 394801
                    DotNetFramework_GetVersion = "4.6.1"
                Case 393295 To 394253
                    DotNetFramework_GetVersion = "4.6"
                Case 379893 To 393294
                    DotNetFramework_GetVersion = "4.5.2"
                Case 378675 To 379892
                    DotNetFramework_GetVersion = "4.5.1"
                Case Else
                    DotNetFramework_GetVersion = "x.x.x"
            End Select
        Else
            '4.5以降で無い場合
            DotNetFramework_GetVersion = "x.x.x"
        End If
    End Function

    'アプリケーションを起動する
    Public Function LaunchApplication_by_File(ByVal FileName As String, Optional ByVal Param As String = "", Optional ByVal FlgMes As Boolean = True, Optional Win As ProcessWindowStyle = ProcessWindowStyle.Normal, Optional ByVal FlgBlk As Boolean = False) As Boolean
        ' One Process object is used for the start, the optional wait and the final Close.
        Dim curProc As New Process
        Try
            curProc.StartInfo.WindowStyle = Win '...Normal' 通常サイズ '...MINIMIZE' 最小化 ?'...MAXIMIZED' 最大化
            curProc.StartInfo.FileName = FileName
            curProc.StartInfo.Arguments = Param
            ' The inner Try retries only on a Win32Exception under Unix; any other failure,
            ' including a failed retry, reaches the outer Catch.
            Try
                curProc.Start()
            Catch ex As ComponentModel.Win32Exception When Environment.OSVersion.Platform = PlatformID.Unix
                ' Mono's shell finds xdg-open for a URL or document but never runs it (mono/mono
                ' issue 19836), so FileName is handed to xdg-open here.
                curProc.StartInfo.UseShellExecute = False
                curProc.StartInfo.Arguments = """" & FileName & """"
                curProc.StartInfo.FileName = "xdg-open"
                curProc.Start()
            End Try
        Catch ex As Exception
            ' With FlgMes False the failure is silent and the caller sees only the False result.
            If FlgMes = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, "LaunchApplication_by_File アプリケーション起動不可")
            End If
            curProc.Dispose()
            Return False
            ':起動不可アプリの場合。
        End Try
        ' With FlgBlk True the caller blocks until the started process exits.
        If FlgBlk = True Then
            curProc.WaitForExit()
        End If
        If Not IsNothing(curProc) Then
            curProc.Close()
        End If
        ' True means only that the start call did not throw, not that the program ran
        ' successfully.
        Return True
    End Function

    Public Sub DispByEditor(ByVal FileName As String, Optional ByVal FlgKil As Boolean = False, Optional ByVal FlgZ As String = "", Optional ByVal FlgOpt As String = "")
        ' With no editor chosen, the quoted file name itself is started, so the shell opens it
        ' with whatever program is associated with it.
        If FlgZ = "" Then
            Call LaunchApplication_by_File("""" & FileName & """")
        Else
            ' The window title is built from Name and Path of the file, and FlgKil is applied
            ' before the editor is chosen, so the close runs even when FlgZ matches no case below.
            If FlgKil = True Then
                Call Window_Close(Name(FileName) & " - WZ9(sdi) / " & Path(FileName))
            End If
            Select Case FlgZ
                Case "WZ"
                    ' FileName is quoted so paths with spaces stay one argument, and FlgOpt
                    ' follows after a single space when given.
                    Call LaunchApplication_by_File("C:\Program Files\WZ EDITOR 9\wzeditor.exe", """" & FileName & """" & IIf(FlgOpt = "", "", " " & FlgOpt))
                Case "BZ"
                    Call LaunchApplication_by_File("D:\Tools\Bz\Bz.exe", """" & FileName & """" & IIf(FlgOpt = "", "", " " & FlgOpt))
            End Select
        End If
    End Sub

    'システムフォルダを返す
    '   Num=(Environment.Special Folder)
    'ex. A = GetSystemFolder(Environment.SpecialFolder.System)
    Public Function GetSystemFolder(ByVal Num As Environment.SpecialFolder) As String
        GetSystemFolder = Environment.GetFolderPath(Num)
    End Function

    'アプリケーションフォルダを返す
    '正常に取得できた場合は、末尾にフォルダ区切り「\」が付きます。
    'インストール外パスや権限が無く起動出来ないアプリケーションの場合は、空文字列が返る事があります
    '   nam=(IE/InternetExplorer/ED/Edge/FF/FireFox/OP/Opera/VV/Vivaldi/GC/Chrome/GoogleChrome/LS/LunaScape/SDD/ShopDingDong)
    'ex. A = GetAppFolder("GC")
    Public Function GetAppFolder(ByVal Nam As String) As String
        Dim StrBuf As String
        Dim Mozilla_Sub As String
        Dim ary_buf() As String
        Dim FF_Dir As String = ""
        Dim FF_Flg As Boolean = False
        Dim keyPath As String = ""
        ' Each matched case ends with Exit Function; only an unknown name, or the Edge branch
        ' below hitting Exit Select, reaches the empty result at the end.
        Select Case Nam
            Case "IE", "InternetExplorer"
                keyPath = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\IEXPLORE.EXE"
                StrBuf = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "Path")
                ' One trailing ";" is removed, so "C:\Program Files\Internet Explorer;" becomes
                ' "C:\Program Files\Internet Explorer".
                If (Right(StrBuf, 1) = ";") Then StrBuf = Left(StrBuf, Len(StrBuf) - 1) '末尾が';'の場合。
                GetAppFolder = StrBuf
                Exit Function
            Case "ED", "Edge"
                ' Below version code 10 the App Paths entry is used; on 10 or later a fixed
                ' "microsoft-edge:" text is returned instead of a folder.
                If Windows_GetVersionCode() < 10.0 Then
                    keyPath = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\msedge.exe"
                    StrBuf = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "Path")
                    ' An empty registry value leaves the Select and falls through to the empty
                    ' result at the end of the function.
                    If StrBuf = "" Then Exit Select
                    GetAppFolder = StrBuf
                Else
                    GetAppFolder = "microsoft-edge:" 'リターンで文字列を返せば何でも可。
                End If
                Exit Function
            Case "FF", "FireFox" 'ファイルフォックス
                ' Four TaskBarIDs keys are tried in order, two machine-wide and then two per-user,
                ' and the first name listed under the first non-empty key is returned.
                keyPath = "SOFTWARE\Wow6432Node\Mozilla\Firefox\TaskBarIDs"
                ary_buf = Registry_GetKeyList(HKEY_LOCAL_MACHINE, keyPath)
                If Not IsNothing(ary_buf) Then
                    If 0 <= UBound(ary_buf) Then
                        GetAppFolder = ary_buf(0)
                        Exit Function
                    End If
                End If
                keyPath = "SOFTWARE\Mozilla\Firefox\TaskBarIDs"
                ary_buf = Registry_GetKeyList(HKEY_LOCAL_MACHINE, keyPath)
                If Not IsNothing(ary_buf) Then
                    If 0 <= UBound(ary_buf) Then
                        GetAppFolder = ary_buf(0)
                        Exit Function
                    End If
                End If
                '--HKEY_CURRENT_USER
                keyPath = "Software\Mozilla\Firefox\TaskBarIDs"
                ary_buf = Registry_GetKeyList(HKEY_CURRENT_USER, keyPath)
                If Not IsNothing(ary_buf) Then
                    If 0 <= UBound(ary_buf) Then
                        GetAppFolder = ary_buf(0)
                        Exit Function
                    End If
                End If
                keyPath = "Software\Wow6432Node\Mozilla\Firefox\TaskBarIDs"
                ary_buf = Registry_GetKeyList(HKEY_CURRENT_USER, keyPath)
                If Not IsNothing(ary_buf) Then
                    If 0 <= UBound(ary_buf) Then
                        GetAppFolder = ary_buf(0)
                        Exit Function
                    End If
                End If
                ' The loop exits with keyPath still holding the key where CurrentVersion was
                ' found, and the Main subkey path below is built from it.
                For flgBit = 0 To 1 '0:32bit,1:64bit
                    Mozilla_Sub = IIf(flgBit = 0, "", "Wow6432Node\")
                    keyPath = "SOFTWARE\" & Mozilla_Sub & "Mozilla\Mozilla Firefox"
                    FF_Dir = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "CurrentVersion")
                    If FF_Dir <> "" Then FF_Flg = True : Exit For
                Next
                ' When neither key has a CurrentVersion value, an empty string is returned.
                If FF_Flg = False Then
                    GetAppFolder = ""
                    Exit Function
                End If
                keyPath = keyPath & "\" & FF_Dir & "\Main"
                StrBuf = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "Install Directory")
                GetAppFolder = StrBuf
                Exit Function
            Case "OP", "Opera"
                keyPath = "Software\Opera Software"
                StrBuf = RegistryGet_SZ(HKEY_CURRENT_USER, keyPath, "Last CommandLine")
                ' Four value names are tried in turn, and the first non-empty one is used.
                If StrBuf = "" Then StrBuf = RegistryGet_SZ(HKEY_CURRENT_USER, keyPath, "Last Stable Install Path")
                If StrBuf = "" Then StrBuf = RegistryGet_SZ(HKEY_CURRENT_USER, keyPath, "Last CommandLine v2")
                If StrBuf = "" Then StrBuf = RegistryGet_SZ(HKEY_CURRENT_USER, keyPath, "Last Install Path")
                If StrBuf <> "" Then
                    Try
                        ' GetFullPath normalises the stored text; if it fails, StrBuf becomes
                        ' empty before being passed to Path.
                        StrBuf = System.IO.Path.GetFullPath(StrBuf)
                    Catch ex As ArgumentException
                        StrBuf = ""
                    Catch ex As Exception
                        StrBuf = ""
                    End Try
                End If
                GetAppFolder = Path(StrBuf)
                Exit Function
            Case "VV", "Vivaldi"
                keyPath = "Software\Vivaldi"
                StrBuf = RegistryGet_SZ(HKEY_CURRENT_USER, keyPath, "DestinationFolder")
                ' An empty DestinationFolder stays empty; otherwise "\Application" is appended.
                GetAppFolder = If(StrBuf = "", "", StrBuf & "\Application")
                Exit Function
            Case "GC", "Chrome", "GoogleChrome"
                keyPath = "Software\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe"
                StrBuf = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "Path")
                GetAppFolder = StrBuf
                Exit Function
            Case "LS", "LunaScape"
                keyPath = "SOFTWARE\Lunascape Corporation\Lunascape5"
                ' The empty value name reads the key's default value.
                StrBuf = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "")
                GetAppFolder = StrBuf
                Exit Function
            Case "SDD", "ShopDingDong"
                keyPath = "SOFTWARE\TorviRio\ShopDingDong"
                GetAppFolder = RegistryGet_SZ(HKEY_LOCAL_MACHINE, keyPath, "Path")
                Exit Function
        End Select
        ' Reached for names that match no case and for an Edge lookup that found nothing.
        GetAppFolder = ""
    End Function

    '起動可能なアプリケーションの名称を返す
    ':起動出来ない場合は空文字列を返す
    '   nam=(IE/InternetExplorer/ED/Edge/FF/FireFox/OP/Opera/VV/Vivaldi/GC/Chrome/GoogleChrome/SDD/ShopDingDong)
    Public Function GetAppExeName(ByVal Nam As String) As String
        ' LunaScape is not listed here, so it falls to Case Else and gets an empty name.
        Select Case Nam
            Case "IE", "InternetExplorer"
                GetAppExeName = "iexplore.exe"
            Case "ED", "Edge"
                ' Returns an empty name on 10 or later, the same test GetAppFolder uses to return
                ' "microsoft-edge:".
                If Windows_GetVersionCode() < 10.0 Then
                    GetAppExeName = "msedge.exe"
                Else
                    GetAppExeName = ""
                End If
            Case "FF", "FireFox"
                GetAppExeName = "firefox.exe"
            Case "OP", "Opera"
                GetAppExeName = "opera.exe"
            Case "VV", "Vivaldi"
                GetAppExeName = "vivaldi.exe"
            Case "GC", "Chrome", "GoogleChrome"
                GetAppExeName = "chrome.exe"
            Case "SDD", "ShopDingDong"
                GetAppExeName = "ShopDingDong.exe"
            Case Else
                GetAppExeName = ""
        End Select
    End Function

    '環境変数Pathに指定フォルダが登録されていなければ登録
    Public Sub Environ_AddPath(Optional ByVal Path As String = "")
        ' The default folder ends with "\", and the checks below compare that exact text.
        If Path = "" Then Path = MyCom.AppPath & "\"
        Dim KeyPath As String = "SYSTEM\CurrentControlSet\Control\Session Manager\Environment"
        Dim keyVal As String = RegistryGet_SZ(HKEY_LOCAL_MACHINE, KeyPath, "Path")
        ' When the machine Path cannot be read or is empty, nothing is written.
        If keyVal = "" Then Exit Sub
        ' The folder counts as present if it appears followed by ";" anywhere, or, by the Like
        ' test, as the last entry; for example "C:\A;C:\B\" with "C:\B\" is not changed.
        If InStr(1, keyVal, Path & ";") = 0 Then
            If (keyVal Like "*" & Path) = False Then
                keyVal = keyVal & ";" & Path '末尾に追記します。
                ' The value is written back to the machine-wide Path in the registry.
                RegistrySet_SZ(HKEY_LOCAL_MACHINE, KeyPath, "Path", keyVal, False)
            End If
        End If
    End Sub

    '環境変数pathが指定されている事を調べます
    Public Function Environ_CheckPath(ByVal Path As String) As Boolean
        ' Reads the current process's Path, which may differ from the registry value that
        ' Environ_AddPath edits.
        Dim PathList As String = Environ("Path")
        ' A trailing "\" is added first, so "C:\Tools" is looked up as "C:\Tools\" and an entry
        ' stored without the backslash is not matched.
        If (Path Like "*\") = False Then Path = Path & "\"
        ' InStr returns a position, and any non-zero position converts to True.
        If InStr(1, PathList, Path & ";") Then Return True '[先頭>>]
        If (PathList Like "*" & Path) Then Return True '[最後]
        Return False
    End Function

End Module
