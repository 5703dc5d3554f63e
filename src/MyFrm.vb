''' <summary>
''' Helpers for Windows Forms windows and native windows: placing and sizing forms against the
''' primary screen or a multi-monitor extent held in module fields, switching top-most and shaded
''' states, closing or locating native windows through the API wrappers, and applying one font
''' across control trees. The window searches walk child and sibling chains with API.GetWindow. They
''' filter with the Like operator on class names and captions read by MyGetClassName and
''' MyGetWindowText. FindWindowListUnderOne, FindWindowListAPI_Wait and FindWindowHandleByPath are
''' built on those handle lists. Font_CheckUsable fills FontNameCache on its first call and reuses
''' it afterwards, and Font_ChangeAll falls back to SystemFont(0) when no font name is passed.
''' </summary>
Module MyFrm
    ''' <summary>
    ''' Two slots; Font_ChangeAll reads index 0 as its default font name, and when that is empty too
    ''' no font is changed.
    ''' </summary>
    Public SystemFont(1) As String
    ''' <summary>
    ''' Stays Nothing until the first Font_CheckUsable call fills it with the installed family
    ''' names; later calls reuse it, so fonts installed afterwards are not seen.
    ''' </summary>
    Public FontNameCache() As String

    ''' <summary>
    ''' Only its Count is read here: more than one entry makes Window_MoveInScreen clamp against
    ''' MaxMultiMonitorX and MaxMultiMonitorY instead of the primary screen size.
    ''' </summary>
    Public MultiMonitors As New Collection
    Public PrimaryMonitor As Long
    ''' <summary>
    ''' Right and bottom limits used by Window_MoveInScreen when MultiMonitors holds more than one
    ''' entry.
    ''' </summary>
    Public MaxMultiMonitorX As Long
    Public MaxMultiMonitorY As Long
    Public Const MAX_HISTORY As Integer = 100

    ''' <summary>
    ''' ｺﾝﾄﾛｰﾙ格納配列内でのｲﾝﾃﾞｯｸｽを取得
    ''' </summary>
    ''' <param name="Controls">ｺﾝﾄﾛｰﾙ格納配列</param>
    ''' <param name="Target">検索対象</param>
    ''' <returns>配列内でのｲﾝﾃﾞｯｸｽ</returns>
    Public Function GetControlIndex(Controls() As Object,
                             Target As Object) As Integer
        Dim Idx As Integer

        ' Compares by reference with Is, so the first slot holding that very object wins; a
        ' Nothing array or no matching slot gives -1.
        If IsNothing(Controls) Then Return -1
        For Idx = 0 To UBound(Controls)
            If Controls(Idx) Is Target Then Return Idx
        Next
        Return -1
    End Function
    ''' <summary>
    ''' ﾌｫｰﾑのｶｽﾀﾑ位置指定
    ''' </summary>
    ''' <param name="Obj">ﾌｫｰﾑ</param>
    ''' <param name="x0">X座標左基点正規位置(-1ならそのまま)</param>
    ''' <param name="x1">X座標右基点正規位置(-1ならそのまま)</param>
    ''' <param name="y0">Y座標上基点正規位置(-1ならそのまま)</param>
    ''' <param name="y1">Y座標下基点正規位置(-1ならそのまま)</param>
    ''' <remarks>0～100の値で指定することで比率設定する</remarks>
    Public Sub Window_ResizeRatio(Obj As System.Windows.Forms.Form,
                           Optional ByVal x0 As Integer = -1,
                           Optional ByVal x1 As Integer = -1,
                           Optional ByVal y0 As Integer = -1,
                           Optional ByVal y1 As Integer = -1,
                           Optional FlgDsp As Boolean = True)
        With Obj
            ' Restores a minimized or maximized form to Normal first, so the bounds set below
            ' apply to the normal window.
            If .WindowState = System.Windows.Forms.FormWindowState.Minimized OrElse .WindowState = System.Windows.Forms.FormWindowState.Maximized Then
                .WindowState = System.Windows.Forms.FormWindowState.Normal                        '最小最大なら最小化解除
            End If
            ' With FlgDsp False the form is only hidden and the method returns before any
            ' positioning, because the colon puts Return inside the Else branch.
            If FlgDsp Then .Show() Else .Hide() : Return
            ' With all four edges given, SetBounds places the form in one call; e.g. on a
            ' 1920x1080 primary screen x0=10, x1=60, y0=0, y1=50 gives Left 192, Top 0, Width
            ' 1152-192=960, Height 540.
            If x0 <> -1 AndAlso x1 <> -1 AndAlso
                y0 <> -1 AndAlso y1 <> -1 Then
                '0～100に正規化(X座標への比率で変更)
                .SetBounds(
                    CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * x0 / 100),
                    CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * y0 / 100),
                    CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * x1 / 100 -
                        System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * x0 / 100),
                    CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * y1 / 100 -
                        System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * y0 / 100)
                )
            Else
                ' With only some edges given, each is applied alone; x0 is set before x1 so the
                ' width spans from the new Left to the x1 edge, e.g. x0=25, x1=75 on a 1920 screen
                ' gives Left 480 and Width 1440-480=960.
                If x0 <> -1 Then .Left = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * x0 / 100)
                If y0 <> -1 Then .Top = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * y0 / 100)
                If x1 <> -1 Then .Width = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * x1 / 100 - .Left)
                If y1 <> -1 Then .Height = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * y1 / 100 - .Top)
            End If
        End With
    End Sub
    ''' <summary>
    ''' ウィンドウをすべてのモニタ表示範囲中に移動
    ''' </summary>
    ''' <param name="Obj">ObjさんをSWP</param>
    ''' <param name="Tx">移動後の左位置</param>
    ''' <param name="Ty">移動後の上位置</param>
    Public Sub Window_MoveInScreen(Obj As System.Windows.Forms.Form,
                            Optional Tx As Integer = Int32.MinValue,
                            Optional Ty As Integer = Int32.MinValue,
                            Optional Tw As Integer = Int32.MinValue,
                            Optional Th As Integer = Int32.MinValue)
        Dim Rct As Drawing.Rectangle
        Dim MaxX As Integer
        Dim MaxY As Integer
        ' Any WindowState other than Normal leaves the window untouched.
        If Obj.WindowState <> FormWindowState.Normal Then Exit Sub
        With Obj
            ' Int32.MinValue in any argument means keep the form's current value for that position
            ' or size.
            If Tx <> Int32.MinValue Then
                Rct.X = Tx
            Else
                Rct.X = .Left
            End If
            If Ty <> Int32.MinValue Then
                Rct.Y = Ty
            Else
                Rct.Y = .Top
            End If
            If Tw <> Int32.MinValue Then
                Rct.Width = Tw
            Else
                Rct.Width = .Width
            End If
            If Th <> Int32.MinValue Then
                Rct.Height = Th
            Else
                Rct.Height = .Height
            End If

            ' With zero or one entry in MultiMonitors the limit is the primary screen size;
            ' otherwise the module-wide extents are used.
            If MultiMonitors.Count <= 1 Then
                MaxX = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
                MaxY = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
            Else
                MaxX = MaxMultiMonitorX
                MaxY = MaxMultiMonitorY
            End If

            ' Capping the size first keeps MaxX - Width and MaxY - Height at zero or more for the
            ' shift below.
            If MaxX < Rct.Width Then Rct.Width = MaxX
            If MaxY < Rct.Height Then Rct.Height = MaxY
            ' A window reaching the right or bottom limit is slid back so its far edge sits on the
            ' limit, e.g. MaxX 1920, X 1800, Width 400 gives X 1520.
            If MaxX <= (Rct.X + Rct.Width) Then Rct.X = MaxX - Rct.Width
            If MaxY <= (Rct.Y + Rct.Height) Then Rct.Y = MaxY - Rct.Height

            ' Negative positions, such as a passed Tx below zero, are pulled to the origin; this
            ' runs after the shift so the left and top edges take priority over the far edges.
            If Rct.X < 0 Then Rct.X = 0
            If Rct.Y < 0 Then Rct.Y = 0

            .SetBounds(Rct.X, Rct.Y, Rct.Width, Rct.Height)
        End With
    End Sub
    ''' <summary>
    ''' 非表示なメニュー状態でのｳｨﾝﾄﾞｳｻｲｽﾞ(高さ)調整
    ''' </summary>
    ''' <param name="ObjF">ウィンドウ</param>
    ''' <param name="ObjT">存在させないコンポーネントが使っていた場所</param>
    ''' <param name="ObjS">存在させないコンポーネントが使っていた場所</param>
    Public Sub Window_Shade(ObjF As System.Windows.Forms.Form,
                    ObjT As System.Windows.Forms.ToolStrip,
                    Optional ObjS As System.Windows.Forms.StatusStrip = Nothing,
                    Optional ByRef BackShade As Integer = 0)
        Dim HT As Integer = ObjT.Height 'ﾒﾆｭｰの高さ
        If ObjS IsNot Nothing Then HT += ObjS.Height 'ｽﾃｰﾀｽの高さを足す
        With ObjF
            ' Works as a toggle keyed on client height: when it differs from the strip heights,
            ' the current Height is saved in BackShade and the form shrunk so only the strips fit.
            ' E.g. Height 600, client 561, HT 50 gives 600+50-561=89. A second call then finds the
            ' client height equal to HT and restores 600. Callers must pass the same BackShade
            ' variable each time, and maximized forms are left alone.
            If .WindowState <> Windows.Forms.FormWindowState.Maximized Then
                If .ClientSize.Height <> HT Then 'ﾒﾆｭｰｽﾃｰﾀｽ隠蔽状態
                    BackShade = .Height
                    .Height += HT - .ClientSize.Height 'ｵﾌｾｯﾄ分引く
                Else
                    .Height = BackShade
                End If
            End If
        End With
    End Sub
    Public Sub Window_TopMost(Obj As System.Windows.Forms.Form,
                              Flag As Boolean)
        ' NOSIZE and NOMOVE make SetWindowPos ignore the zero coordinates, so only the Z-order
        ' placement changes.
        If Flag Then
            API.SetWindowPos(Obj.Handle, API.WINDOW_POS.TOPMOST, 0, 0, 0, 0, API.WINDOW_SWP.NOSIZE + API.WINDOW_SWP.NOMOVE)
        Else
            API.SetWindowPos(Obj.Handle, API.WINDOW_POS.NOTOPMOST, 0, 0, 0, 0, API.WINDOW_SWP.NOSIZE + API.WINDOW_SWP.NOMOVE)
        End If
    End Sub
    Public Function Window_Close(WinCap As String) As Boolean
        Dim WHnd As Integer, LastHnd As Integer
        ' FindWindow returns one window at a time, so this repeats until no top-level window has
        ' this caption (True when it closed at least one), or until a window that was sent
        ' WM_CLOSE is still there (False).
        Do While True
            WHnd = API.FindWindow(Nothing, WinCap)
            If WHnd = 0 Then
                Return LastHnd <> 0
            End If
            If WHnd = LastHnd Then
                Return False
            End If
            ' SendMessage waits until the target window has processed WM_CLOSE, so a window that
            ' closed is normally gone by the next FindWindow.
            API.SendMessage(WHnd,
                            API.WINDOW_MESSAGE.WM_CLOSE,
                            0, 0)
            LastHnd = WHnd
        Loop

    End Function

    Public Function Get_WindowClass(Cap As String) As String
        Dim Cls As String = ""
        Dim WHnd As Integer
        Dim Ret As Integer
        WHnd = API.FindWindow(Nothing, Cap)
        If WHnd <> 0 Then

            ' GetClassName writes into a 200-character buffer and the name is cut at the first
            ' null character; a buffer with no null, no window with this caption, or a zero return
            ' all give an empty string.
            Cls = Space(200)
            Ret = API.GetClassName(WHnd, Cls, Len(Cls))
            If 0 < Ret Then
                Ret = InStr(Cls, vbNullChar)
                If Ret = 0 Then
                    Cls = ""
                Else
                    Cls = Left(Cls, Ret - 1)
                End If
            End If
        End If
        Return Cls
    End Function
    ''' <summary>
    ''' クラス名からウィンドウハンドルを取得
    ''' </summary>
    ''' <param name="Cls">クラス名</param>
    ''' <returns>ウィンドウハンドル</returns>
    Public Function Get_ChildWindowHandle(Cls As String) As Long
        Dim WinHnd As Integer
        Dim ChildHwnd As Integer
        'ｳｨﾝﾄﾞｳ取得
        WinHnd = API.FindWindow(Cls, Nothing)
        ' The window is found by class name with no caption, and its first child is returned; 0
        ' comes back when either the window or a child is missing.
        If WinHnd = 0 Then
            '取得できねば0
            Return 0
        Else
            'ウィンドウあればその子ウィンドウ取得
            ChildHwnd = API.GetWindow(WinHnd, API.WINDOW_GW.GW_CHILD)
            If ChildHwnd = 0 Then
                Return 0
            End If
            Return ChildHwnd
        End If
    End Function
    ''' <summary>
    ''' 子ウィンドウハンドル列挙
    ''' </summary>
    ''' <param name="hWnd">親ウィンドウのハンドル</param>
    ''' <returns>子ウィンドウListhWnd列挙</returns>
    Public Function Get_ChildWindowHandleList(hWnd As Integer) As Integer()
        Dim List() As Integer = {}
        Dim LastHwnd As Integer
        ' Walks the sibling chain from the first child via GW_HWNDNEXT until a 0 handle; the first
        ' handle is passed to MyArr.AddInt before any test, so for a window with no children that
        ' stored value is 0.
        LastHwnd = API.GetWindow(hWnd, API.WINDOW_GW.GW_CHILD)
        Do
            Call MyArr.AddInt(List, LastHwnd)
            LastHwnd = API.GetNextWindow(LastHwnd, API.GET_WINDOW.GW_HWNDNEXT)
        Loop While LastHwnd <> 0
        Return List
    End Function
    ''' <summary>
    ''' ウィンドウ内ウィンドウを入れる配列
    ''' </summary>
    Private ListhWnd() As Integer
    ''' <summary>
    ''' 列挙子
    ''' </summary>
    ''' <param name="hWnd">親ウィンドウのハンドル</param>
    ''' <returns>
    ''' 非0:列挙続行
    ''' 0:終了
    ''' </returns>
    Public Function EnumChildProc(hWnd As Integer) As Long
        ' Collects each handle in ListhWnd and returns 1, the value its contract treats as
        ' continue.
        Call MyArr.AddInt(ListhWnd, hWnd)
        Return 1
    End Function
    ''' <summary>
    ''' ウィンドウハンドルリスト取得
    ''' </summary>
    ''' <param name="ProcName">ウィンドウクラス名</param>
    ''' <param name="WindowText">ウィンドウ名</param>
    ''' <returns>ウィンドウハンドルリスト</returns>
    Public Function FindWindowList(Optional ProcName As String = "",
        Optional WindowText As String = "") As Integer()
        Dim hList() As Integer = Nothing
        ' Starts at the foreground window and follows GW_HWNDNEXT, so only that window and those
        ' after it in Z order are examined.
        Dim hWnd As Integer = API.GetForegroundWindow
        Dim Flg As Boolean

        Do While hWnd > 0
            Flg = True
            'ｸﾗｽ名ﾁｪｯｸ
            If ProcName <> "" Then
                If Not (MyGetClassName(hWnd) Like ProcName) Then Flg = False
            End If
            'ｳｨﾝﾄﾞｳ名ﾁｪｯｸ
            If WindowText <> "" Then
                If Not (MyGetWindowText(hWnd) Like WindowText) Then Flg = False
            End If
            If Flg Then
                Call MyArr.AddInt(hList, hWnd)
            End If
            hWnd = API.GetWindow(hWnd, _
            API.WINDOW_GW.GW_HWNDNEXT)
        Loop
        ' Stays Nothing when no window matched; FindWindowListAPI_Wait keeps polling on exactly
        ' that value.
        Return hList
    End Function
    ''' <summary>
    ''' 指定ｳｨﾝﾄﾞｳ以下のｺﾝﾄﾛｰﾙでｸﾗｽ名ｷｬﾌﾟｼｮﾝ合致リストを取得
    ''' </summary>
    ''' <param name="hWnd">ウィンドウハンドル</param>
    ''' <param name="ClassName">ウィンドウクラス</param>
    ''' <param name="WindowText">キャプション</param>
    ''' <param name="Max">最大再帰回数</param>
    ''' <param name="NowDps">現在の再帰回数</param>
    ''' <returns></returns>
    Public Function FindWindowListUnder(hWnd As Integer,
                                        Optional ClassName As String = "",
                                        Optional WindowText As String = "",
                                        Optional Max As Integer = -1,
                                        Optional NowDps As Integer = 0) As Integer()
        Dim hList() As Integer = Nothing
        Dim Cld() As Integer
        Dim Flg As Boolean
        ' Max -1 means no depth limit; otherwise a call whose NowDps exceeds Max returns Nothing,
        ' e.g. Max 1 searches the children and grandchildren of the starting window.
        If 0 <= Max And Max < NowDps Then Return Nothing
        hWnd = API.GetWindow(hWnd, _
        API.WINDOW_GW.GW_CHILD)

        Do While hWnd > 0
            Flg = True
            If ClassName <> "" And
            Not (MyGetClassName(hWnd) Like ClassName) Then
                Flg = False
            End If
            If WindowText <> "" And
            Not (MyGetWindowText(hWnd) Like WindowText) Then
                Flg = False
            End If
            If Flg Then
                Call MyArr.AddInt(hList, hWnd)
            End If

            ' Each child's subtree is searched even when the child itself did not match, and its
            ' results follow that child, so the list is in depth-first order.
            Cld = FindWindowListUnder(hWnd, ClassName, WindowText, Max, NowDps + 1)
            If Not IsNothing(Cld) Then
                For i As Integer = 0 To UBound(Cld)
                    Call MyArr.AddInt(hList, Cld(i))
                Next
            End If
            hWnd = API.GetWindow(hWnd, _
            API.WINDOW_GW.GW_HWNDNEXT)
        Loop
        Return hList
    End Function
    ''' <summary>
    ''' ｸﾗｽ名ｷｬﾌﾟｼｮﾝ合致ウィンドウ取得
    ''' </summary>
    ''' <param name="hWnd">ウィンドウハンドル</param>
    ''' <param name="ClassName">クラス名</param>
    ''' <param name="WindowText">キャプション</param>
    ''' <param name="Max">最大再帰回数</param>
    ''' <param name="NowDps">現在の再帰回数</param>
    ''' <returns>最初に合致したウィンドウ</returns>
    Public Function FindWindowListUnderOne(hWnd As Integer,
                                           Optional ClassName As String = "",
                                           Optional WindowText As String = "",
                                           Optional Max As Integer = -1,
                                           Optional NowDps As Integer = 0) As Integer
        Dim WL() As Integer

        WL = FindWindowListUnder(hWnd, ClassName, WindowText, Max, NowDps)

        ' Gives the first handle in FindWindowListUnder's depth-first order, or 0 when nothing
        ' matched.
        If IsNothing(WL) Then Return 0

        Return WL(0)
    End Function
    ''' <summary>
    ''' モードレスや遅延モーダルにより OS としてはフォアグラウンド操作するウィンドウがないっぽいものを配列にして返す
    ''' </summary>
    ''' <param name="ProcName">検索するクラス名</param>
    ''' <param name="WindowText">検索するキャプション名</param>
    ''' <param name="Limit">何ミリ秒で諦めるか</param>
    ''' <returns>取得したウィンドウリスト</returns>
    Public Function FindWindowListAPI_Wait(Optional ProcName As String = "",
        Optional WindowText As String = "", Optional Limit As Long = 5000) As Integer()
        Dim hList() As Integer = Nothing        '返り値
        Dim StartTC As Long = System.Environment.TickCount

        ' Polls without sleeping until some window matches or Limit milliseconds pass; at least
        ' one search runs, and Nothing comes back on timeout.
        Do While IsNothing(hList)
            hList = FindWindowList(ProcName, WindowText)
            If Limit <= System.Environment.TickCount - StartTC Then Exit Do
        Loop
        Return hList
    End Function

    Public Function MyGetClassName(hWnd As Integer) As String
        ' The buffer starts as nulls, so the text is cut at the first null after what GetClassName
        ' wrote.
        Dim Buf As String = New String(Chr(0), 512)

        Call API.GetClassName(hWnd, Buf, Len(Buf))
        Return Left(Buf, InStr(Buf, vbNullChar) - 1)
    End Function
    ''' <summary>
    ''' 本家と違ってウィンドウはSubStringによる検索が行われます
    ''' "\..\.."
    ''' 
    ''' ..はクラス名
    ''' \の手前にある"(数)"は同じ型のｲﾝﾃﾞｯｸｽです省略で0(最初に合致というか順列で最初が...的な事)
    ''' "[キャプションのみ文字列]"を下につけます
    ''' </summary>
    ''' <param name="hWnd"></param>
    ''' <param name="Path"></param>
    ''' <returns></returns>
    Public Function FindWindowHandleByPath(hWnd As Integer, Path As String) As Integer
        Dim Result As Integer = 0
        Dim Matchs() As String
        Dim MatchIndex() As Integer
        Dim Caption() As String
        Dim WindowName As String
        Dim Idx2 As Integer
        Dim Idx As Integer
        Dim hList() As Integer
        Dim Ci As Integer

        Matchs = Split(Path, "\")
        ReDim MatchIndex(UBound(Matchs))
        ReDim Caption(UBound(Matchs))

        ' Each segment is split into three parts. The number in parentheses found by
        ' MyStr.Get_StrEncloseRev becomes MatchIndex, or 0 when it is not numeric. The bracketed
        ' text becomes Caption, and what remains after both are removed is the class pattern.
        For Idx = 0 To UBound(Matchs)
            WindowName = MyStr.Get_StrEncloseRev(Matchs(Idx), "(", ")", 0)
            If IsNumeric(WindowName) Then
                MatchIndex(Idx) = CInt(WindowName)
            Else
                MatchIndex(Idx) = 0
            End If
            Matchs(Idx) = MyStr.StrExcludeEncloseRev(Matchs(Idx), "(", ")", 0)
            WindowName = MyStr.Get_StrEnclose(Matchs(Idx), "[", "]", 0, 1)
            Caption(Idx) = WindowName
            Matchs(Idx) = MyStr.StrExcludeEnclose(Matchs(Idx), "[", "]", -1, 1)
        Next

        ' Each segment searches only the direct children of the window found by the previous one;
        ' e.g. "Panel\Edit(1)" takes the first Panel child of hWnd, then the second Edit child of
        ' that panel. Class names match by Like or equality, captions by equality, and Ci counts
        ' only children passing both.
        For Idx = 0 To UBound(Matchs)
            hList = Get_ChildWindowHandleList(hWnd)
            Ci = 0
            For Idx2 = 0 To UBound(hList)
                'クラス名合致する？
                If MyGetClassName(hList(Idx2)) Like Matchs(Idx) OrElse
                MyGetClassName(hList(Idx2)) = Matchs(Idx) Then
                    'キャプション合致する？
                    If Caption(Idx) = "" OrElse
                    MyGetWindowText(hList(Idx2)) = Caption(Idx) Then
                        '同じ型のｲﾝﾃﾞｯｸｽ
                        If Ci = MatchIndex(Idx) Then
                            hWnd = hList(Idx2)  '見つかったのでこの子のも親として
                            '再帰的に検索にはしない
                            Result = hList(Idx2)
                            Exit For
                        End If
                        Ci += 1
                    End If
                End If
            Next Idx2
            ' Idx2 equals hList.Length only when the inner loop ran out without Exit For, so a
            ' segment with no match makes the whole path return 0.
            If Idx2 = hList.Length Then Return 0
        Next
        Return Result
    End Function
    Public Function MyGetWindowText(hWnd As Integer) As String
        ' Same null-trimming as MyGetClassName, applied to the caption.
        Dim Buf As String = New String(Chr(0), 512)

        Call API.GetWindowText(hWnd, Buf, Len(Buf))
        Return Left(Buf, InStr(Buf, vbNullChar) - 1)
    End Function

    ''' <summary>
    ''' 指定ウィンドウが有効になるまで待つ(Limitミリ秒待っても無効なら失敗)
    ''' </summary>
    Public Function WindowWaitForEnable(hWnd As Integer, Optional Limit As Long = 5000) As Boolean
        Dim StartTC As Long = System.Environment.TickCount      ' 待ち始めた時間

        ' Busy-polls without sleeping; IsWindowEnabled must return exactly 1, and reaching Limit
        ' milliseconds first gives False.
        Do While API.IsWindowEnabled(hWnd) <> 1
            If Limit <= System.Environment.TickCount - StartTC Then Return False
        Loop

        Return True
    End Function


    ''' <summary>
    ''' 呼び出し側初期化時SystemFontの初期化を行わなければならない
    ''' </summary>
    ''' <returns></returns>
    Public Function ChoiceSystemFont(Optional FlgMei As Boolean = False) As String
        ' Tries the listed UI font names in a fixed order and returns the first one
        ' Font_CheckUsable finds; the last candidate is tried only when FlgMei is True, and an
        ' empty string means none is installed.
        If Font_CheckUsable("MeiryoUI") Then
            Return "MeiryoUI"
        ElseIf Font_CheckUsable("Meiryo UI") Then
            Return "Meiryo UI"
        ElseIf Font_CheckUsable("MeiryoKe_UIGothic") Then
            Return "MeiryoKe_UIGothic"
        ElseIf FlgMei AndAlso Font_CheckUsable("メイリオ") Then
            Return "メイリオ"
        Else
            Return ""
        End If
    End Function
    Public Function ChoiceSystemFontMonoSpace() As String
        ' Same scheme for the monospace default, with two candidates.
        If Font_CheckUsable("Meiryo") Then
            Return "Meiryo"
        ElseIf Font_CheckUsable("MeiryoKe_Gothic") Then
            Return "MeiryoKe_Gothic"
        Else
            Return ""
        End If
    End Function
    Public Function Font_CheckUsable(FontName As String) As Boolean
        Using Ifc As New System.Drawing.Text.InstalledFontCollection() ' フォントコレクションを作成
            ' システム内フォントが使えるものか判定
            Dim Fmy As System.Drawing.FontFamily
            ' Installed family names are read only while the cache is Nothing, i.e. on the first
            ' call.
            If IsNothing(FontNameCache) Then
                For Each Fmy In Ifc.Families ' インストールされている全てのフォントを列挙　※ビットマップフォントは除く
                    MyArr.AddStr(FontNameCache, Fmy.Name) ' フォント名を格納
                Next Fmy
            End If
            ' The requested name must equal a cached family name as stored.
            For i As Integer = 0 To UBound(FontNameCache)
                If FontName = FontNameCache(i) Then Return True
            Next
        End Using
        Return False
    End Function
    ''' <summary>
    ''' コンポーネント内のすべてのｺﾝﾄﾛｰﾙフォントをFontName依頼,FontNameなしではｼｽﾃﾑﾌｫﾝﾄを入れる
    ''' </summary>
    ''' <param name="Frm"></param>
    ''' <param name="FontName"></param>
    Public Sub Font_ChangeAll(Frm As System.Windows.Forms.Control, Optional FontName As String = "")
        ' An empty FontName falls back to SystemFont(0); if that is also empty nothing is changed.
        If FontName = "" Then FontName = SystemFont(0) ' 適用するフォントを設定
        If FontName <> "" Then
            Dim Con As System.Windows.Forms.Control
            For Each Con In Frm.Controls
                'Conにフォントを設定
                If TypeOf Con Is System.Windows.Forms.Label Or
                TypeOf Con Is System.Windows.Forms.TextBox Or
                TypeOf Con Is System.Windows.Forms.Button Or
                TypeOf Con Is System.Windows.Forms.NumericUpDown Or
                TypeOf Con Is System.Windows.Forms.TabControl Or
                TypeOf Con Is System.Windows.Forms.RadioButton Or
                TypeOf Con Is System.Windows.Forms.DateTimePicker Or
                TypeOf Con Is System.Windows.Forms.ComboBox Or
                TypeOf Con Is System.Windows.Forms.GroupBox Or
                TypeOf Con Is System.Windows.Forms.CheckBox Then
                    ' Each new font keeps the control's current size and style; only the family
                    ' changes.
                    Con.Font = New Font(FontName, Con.Font.Size, Con.Font.Style)
                ElseIf TypeOf Con Is System.Windows.Forms.DataGridView Then
                    With DirectCast(Con, DataGridView)
                        ' ビュー内のグリッドに設定
                        .DefaultCellStyle.Font = New Font(FontName, Con.Font.Size, Con.Font.Style)
                        .ColumnHeadersDefaultCellStyle.Font = New Font(FontName, Con.Font.Size, Con.Font.Style)
                        ' 行のヘッダーが表示されている場合 
                        .RowHeadersDefaultCellStyle.Font = New Font(FontName, Con.Font.Size, Con.Font.Style)
                    End With
                End If
                ' StatusStrip is tested before ToolStrip because it derives from ToolStrip. The
                ' strip font is rebuilt without a style, so its items receive the family and size
                ' in regular style. Continue For skips the container recursion below.
                If TypeOf Con Is System.Windows.Forms.StatusStrip Then
                    Con.Font = New Font(FontName, Con.Font.Size)
                    For Each Itm As System.Windows.Forms.ToolStripItem In DirectCast(Con, System.Windows.Forms.StatusStrip).Items
                        Itm.Font = New Font(FontName, Con.Font.Size, Con.Font.Style)
                    Next
                    Continue For
                    'ToolStripItemはControlの子ではなくControlですらありません
                ElseIf TypeOf Con Is System.Windows.Forms.ToolStrip Then
                    'Conにフォントを設定
                    Con.Font = New Font(FontName, Con.Font.Size)
                    For Each Itm As System.Windows.Forms.ToolStripItem In DirectCast(Con, System.Windows.Forms.ToolStrip).Items
                        Itm.Font = New Font(FontName, Con.Font.Size, Con.Font.Style)
                    Next
                    Continue For
                End If
                'ConがPanel等ならその下にフォントを設定
                If TypeOf Con Is System.Windows.Forms.Panel OrElse
                TypeOf Con Is System.Windows.Forms.TabControl OrElse
                TypeOf Con Is System.Windows.Forms.SplitContainer OrElse
                TypeOf Con Is System.Windows.Forms.ToolStrip OrElse
                TypeOf Con Is System.Windows.Forms.GroupBox Then
                    ' TabPage and SplitterPanel derive from Panel, so recursing through TabControl
                    ' and SplitContainer reaches their pages and panes with the same font name.
                    Call Font_ChangeAll(Con, FontName)
                End If
            Next
        End If
    End Sub
End Module
