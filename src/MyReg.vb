Imports Microsoft.Win32

Module MyReg

    ''' <summary>
    ''' Root values match the Win32 handles. RootKey maps only HKEY_LOCAL_MACHINE specially; any
    ''' other value, HKEY_CURRENT_USER included, means the current user.
    ''' </summary>
    Public Const HKEY_CURRENT_USER As UInteger = &H80000001UI
    Public Const HKEY_LOCAL_MACHINE As UInteger = &H80000002UI

    'ルートキーの取得
    Private Function RootKey(ByVal Root As UInteger) As RegistryKey
        If Root = HKEY_LOCAL_MACHINE Then Return Registry.LocalMachine
        Return Registry.CurrentUser
    End Function

    '値の取得(読めなければ Nothing を返し、Err=True)
    Private Function RegistryGet(ByVal Root As UInteger, ByVal SubKey As String, ByVal Name As String, ByRef Err As Boolean) As Object
        Dim Val As Object = Nothing
        Try
            Using Key As RegistryKey = RootKey(Root).OpenSubKey(SubKey)
                ' OpenSubKey gives Nothing for a missing key, and GetValue gives Nothing for a
                ' missing value. Both cases, like an exception such as access denied, end as
                ' Err=True.
                If Key IsNot Nothing Then Val = Key.GetValue(Name)
            End Using
        Catch ex As Exception
            Val = Nothing
        End Try
        Err = IsNothing(Val)
        Return Val
    End Function

    Public Function RegistryGet_SZ(ByVal Root As UInteger, ByVal SubKey As String, ByVal Name As String, Optional ByRef Err As Boolean = False) As String
        Dim Val As Object = RegistryGet(Root, SubKey, Name, Err)
        ' An empty string comes back on error, so only Err tells a missing value from a stored
        ' empty string.
        If Err Then Return ""
        Return CStr(Val)
    End Function

    Public Function RegistryGet_DWORD(ByVal Root As UInteger, ByVal SubKey As String, ByVal Name As String, Optional ByRef Err As Boolean = False) As Integer
        Dim Val As Object = RegistryGet(Root, SubKey, Name, Err)
        ' A REG_DWORD arrives as Integer. Any other stored type, such as the string "5" or a QWORD
        ' Long, counts as an error and gives 0.
        If Err = False AndAlso TypeOf Val Is Integer Then Return CInt(Val)
        Err = True
        Return 0
    End Function

    '値の書き込み(書けたら True)
    Private Function RegistrySet(ByVal Root As UInteger, ByVal SubKey As String, ByVal Name As String, ByVal Value As Object, ByVal Kind As RegistryValueKind, ByRef Err As Boolean) As Boolean
        Try
            ' CreateSubKey opens the key, or creates every missing level of the path, with write
            ' access. A failure, for example denied access under HKEY_LOCAL_MACHINE, becomes
            ' Err=True.
            Using Key As RegistryKey = RootKey(Root).CreateSubKey(SubKey)
                Key.SetValue(Name, Value, Kind)
            End Using
            Err = False
        Catch ex As Exception
            Err = True
        End Try
        ' The return value and Err are always opposites.
        Return Not Err
    End Function

    Public Function RegistrySet_SZ(ByVal Root As UInteger, ByVal SubKey As String, ByVal Name As String, ByVal Value As String, Optional ByRef Err As Boolean = False) As Boolean
        Return RegistrySet(Root, SubKey, Name, Value, RegistryValueKind.String, Err)
    End Function

    Public Function RegistrySet_DWORD(ByVal Root As UInteger, ByVal SubKey As String, ByVal Name As String, ByVal Value As Integer, Optional ByRef Err As Boolean = False) As Boolean
        ' Value is an Integer, so a negative number is stored as its 32-bit two's-complement
        ' DWORD.
        Return RegistrySet(Root, SubKey, Name, Value, RegistryValueKind.DWord, Err)
    End Function

    'サブキー名の一覧(キーが無ければ Nothing)
    Public Function Registry_GetKeyList(ByVal Root As UInteger, ByVal SubKey As String) As String()
        Try
            Using Key As RegistryKey = RootKey(Root).OpenSubKey(SubKey)
                ' Returning inside Using still disposes the key.
                If Key Is Nothing Then Return Nothing
                Return Key.GetSubKeyNames()
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'サブキーが無ければ作成
    Public Sub Registry_MakeSubKey(ByVal Root As UInteger, ByVal SubKey As String)
        Try
            ' The key is created only so that it exists, so it is closed at once. Any error is
            ' swallowed and the call fails silently.
            RootKey(Root).CreateSubKey(SubKey).Close()
        Catch ex As Exception
        End Try
    End Sub

End Module
