''' <summary>
''' Shared program state and small general helpers. InitCommon fills the folder paths and the debug
''' flag that other code reads. Settings are kept per section and key under the product name in the
''' VB program-settings registry area. The remaining functions pad numbers, keep only the time of
''' day, URL-encode, wait while pumping messages and find the earliest of several words.
''' </summary>
Module MyCom

    Public AppPath As String = ""   'プログラムのフォルダ
    Public DataPath As String = ""  'データ(ログ)のフォルダ
    Public IsDbg As Boolean = False 'デバッグ中のみTrue

    '共通の初期化
    Public Sub InitCommon(ByVal Mode As Integer)
        ' Mode is not read, and DataPath starts as the program folder.
        AppPath = My.Application.Info.DirectoryPath
        DataPath = AppPath
        IsDbg = Debugger.IsAttached
    End Sub

#Region "設定(レジストリー)"
    'Storeが""の時はプログラム自身の設定(レジストリー)に保存します
    Public Function InitialGet(ByVal Section As String, ByVal Key As String, ByVal DefVal As String, ByVal Store As String) As String
        ' Store is ignored: every value goes through GetSetting under the product name, whatever
        ' Store holds.
        Return GetSetting(My.Application.Info.ProductName, Section, Key, DefVal)
    End Function
    Public Function InitialGetInt(ByVal Section As String, ByVal Key As String, ByVal DefVal As Integer, ByVal Store As String) As Integer
        ' CInt throws InvalidCastException when the stored text is not a number.
        Return CInt(InitialGet(Section, Key, CStr(DefVal), Store))
    End Function
    Public Sub InitialPut(ByVal Section As String, ByVal Key As String, ByVal Value As Object, ByVal Store As String)
        SaveSetting(My.Application.Info.ProductName, Section, Key, CStr(Value))
    End Sub
#End Region

    'Numを左からFilで埋めてLen桁の文字列にします
    Public Function Get_ReedNum(ByVal Num As Object, ByVal Fil As String, ByVal Len As Integer) As String
        ' Only the first character of Fil is used. Get_ReedNum(7, "0", 3) gives "007", and text
        ' already Len or longer comes back unchanged.
        Return CStr(Num).PadLeft(Len, CChar(Fil))
    End Function

    '時刻のみ
    Public Function GetTimeOnly(ByVal Value As Date) As Date
        ' The result keeps the time of day but moves it to the minimum Date value, so times from
        ' different days compare equal.
        Return New Date(Value.TimeOfDay.Ticks)
    End Function

    'UTF-8でURLエンコード
    Public Function UrlEncodeUtf8(ByVal Txt As String) As String
        Return Web.HttpUtility.UrlEncode(Txt, Text.Encoding.UTF8)
    End Function

    'Msミリ秒待ちます(FlgDoe:待つ間メッセージを処理、FlgSlp:待つ間スリープ)
    Public Sub WaitTime(ByVal Ms As Integer, Optional ByVal FlgDoe As Boolean = True, Optional ByVal FlgSlp As Boolean = True)
        Dim Tc As Integer = Environment.TickCount
        Do While Environment.TickCount - Tc < Ms
            ' With FlgDoe, queued UI events run inside the wait, so handlers can re-enter the
            ' caller. With FlgSlp False, the loop spins without sleeping.
            If FlgDoe Then Application.DoEvents()
            If FlgSlp Then Threading.Thread.Sleep(10)
        Loop
    End Sub

    'Start以降で、カンマ区切りの語のうち最初に見つかった位置(無ければ0)。Lenに見つかった語の長さ
    Public Function InString(ByVal Start As Integer, ByVal Txt As String, ByVal Words As String, Optional ByRef Len As Integer = 0, Optional ByVal Compare As CompareMethod = -1) As Integer
        Dim Pos As Integer = 0
        ' -1 stands for "not given" and becomes Binary, which is case-sensitive.
        If Compare = -1 Then Compare = CompareMethod.Binary
        For Each Wrd As String In Split(Words, ",")
            Dim i As Integer = InStr(Start, Txt, Wrd, Compare)
            ' Keeps the smallest positive position; on a tie, the earlier word wins. InString(1,
            ' "abcd", "cd,b") returns 2 with Len 1. An empty word, as in "a,,b", matches at Start
            ' itself.
            If 0 < i AndAlso (Pos = 0 OrElse i < Pos) Then
                Pos = i
                Len = Wrd.Length
            End If
        Next
        Return Pos
    End Function

End Module
