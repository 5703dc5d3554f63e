' Drives a vaccine-booking site in an embedded WebView2 browser, with a toolbar for manual
' browsing and a step-by-step automatic booking run. The Start button checks the link, ticket
' number and password, opens the link and sets the section to LOGIN. After that, two paths share
' the SectionMode state: TimerMain runs the step for the current section on each tick, and
' NavigationCompleted moves from the my-page section to the calendar once each page has loaded.
' TimerStart can press Start by itself at a chosen time of day.
Imports WakuVaccine.Program

Public Class FormMain

  Private DoJustFocus As Boolean = False

  Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    'アプリを初期化します
    Init_All()
    Text += " " & _
          My.Application.Info.Version.Major & "." & _
          My.Application.Info.Version.Minor & My.Application.Info.Version.Build
    'WebView2をスタートアップします
    InitializeAsync()
    '初期ページを開きます
    Me.WebMain.Source = New System.Uri(UrlTopPage)
    Me.WebAds.Source = New System.Uri("https://www.toolmaker.example/Version/Vaccine/TopPage_Ads.htm")
    'レジストリー情報をロードします
    Program.LoadInit()
  End Sub

  ''' <summary>
  ''' Async Sub that the load handler calls without waiting, so its handlers are attached only after
  ''' each CoreWebView2 exists; CoreWebView2 is Nothing until EnsureCoreWebView2Async finishes,
  ''' which is why each AddHandler comes after its Await. Both views send new-window requests to the
  ''' same handler, but only WebMain tracks title and history.
  ''' </summary>
  Private Async Sub InitializeAsync()
    Await WebMain.EnsureCoreWebView2Async(Nothing)
    AddHandler WebMain.CoreWebView2.NewWindowRequested, AddressOf CoreWebView2_NewWindowRequested
    AddHandler WebMain.CoreWebView2.DocumentTitleChanged, AddressOf CoreWebView2_DocumentTitleChanged
    AddHandler WebMain.CoreWebView2.HistoryChanged, AddressOf CoreWebView2_HistoryChanged
    Await WebAds.EnsureCoreWebView2Async(Nothing)
    AddHandler WebAds.CoreWebView2.NewWindowRequested, AddressOf CoreWebView2_NewWindowRequested
  End Sub

  Private Sub FormMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    '終了時にレジストリー情報をセーブします
    Program.SaveInit()
  End Sub

  Private Sub FormMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
    'ツールバーのリサイズを行います
    TsComboUrl.Size = MyTst.GetSpringWidth(TBarMain, TsComboUrl, False)
  End Sub

  Private Sub TBarMain_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles TBarMain.ItemClicked
    ' Buttons are matched by their Name, so renaming a toolbar item in the designer silently
    ' breaks its case here.
    Select Case e.ClickedItem.Name
      Case "TsButtonBack"
        WebMain.GoBack()
      Case "TsButtonForward"
        WebMain.GoForward()
      Case "TsButtonRefresh"
        WebMain.Refresh()
      Case "TsButtonStop"
        WebMain.Stop()
      Case "TsButtonHome"
        WebMain.CoreWebView2.Navigate(UrlTopPage)
      Case Else
    End Select
  End Sub

  Private Sub TsComboSearch_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles TsComboSearch.Enter
    TsComboSearch.SelectAll()
  End Sub

  Private Sub TsComboSearch_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TsComboSearch.KeyDown
    If e.KeyCode = Keys.Enter Then
      MyCmb.History(TsComboSearch.ComboBox, True)
      ' The typed text is UTF-8 URL-encoded and put into a Japanese-language search that asks for
      ' 100 results per page.
      WebMain.CoreWebView2.Navigate("http://www.google.com/search?hl=ja&lr=lang_ja&ie=UTF-8&oe=UTF-8&q=" & MyCom.UrlEncodeUtf8(TsComboSearch.Text) & "&num=100")
    End If
  End Sub

  Private Sub TsComboSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TsComboSearch.KeyPress
    ' Marks Return and Escape as handled, so the control does no further processing of those
    ' characters after KeyDown has acted on Enter.
    If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) OrElse e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
      e.Handled = True
    End If
  End Sub

  Private Sub TsComboUrl_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles TsComboUrl.Enter
    TsComboUrl.SelectAll()
  End Sub

  Private Sub TsComboUrl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TsComboUrl.KeyDown
    If e.KeyCode = Keys.Enter Then
      Try
        ' CoreWebView2.Navigate throws ArgumentException for text that is not a valid absolute
        ' URI, such as a bare host name without a scheme.
        WebMain.CoreWebView2.Navigate(TsComboUrl.Text)
      Catch ex As ArgumentException
        MsgBox("URLが可笑しいです。確認してください。", MsgBoxStyle.Critical)
      End Try
    End If
  End Sub

  Private Sub TsComboUrl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TsComboUrl.KeyPress
    If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) OrElse e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
      e.Handled = True
    End If
  End Sub

  Private Sub ButtonStart_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click
    ' Unchecks the timer toggle so an armed scheduled start cannot fire again once a run has
    ' begun, by hand or by TimerStart.
    Me.CheckTimer.Checked = False
    ' Each required field is rejected both when empty and when it still holds its placeholder
    ' default; the venue name is not checked.
    If TextLink.Text = "" Or TextLink.Text = DEFAULT_LINK Then
      MsgBox("リンクURLを設定してください。", MsgBoxStyle.Critical)
      Exit Sub
    End If
    If TextTicketNumber.Text = "" Or TextTicketNumber.Text = DEFAULT_TICKET_NUMBER Then
      MsgBox("接種券番号を設定してください。", MsgBoxStyle.Critical)
      Exit Sub
    End If
    If TextPW.Text = "" Or TextPW.Text = DEFAULT_PW Then
      MsgBox("パスワードを設定してください。", MsgBoxStyle.Critical)
      Exit Sub
    End If
    Me.PBar.Value = 0
    ' The bar is full at FINISH, the last of the seven steps.
    Me.PBar.Maximum = SECTION.FINISH
    Try
      Me.WebMain.CoreWebView2.Navigate(Me.TextLink.Text)
    Catch ex As Exception
      MsgBox("リンクURLが可笑しいです。確認してください。", MsgBoxStyle.Critical)
      Exit Sub
    End Try
    ' The section is set to LOGIN and the timer is enabled only after Navigate succeeds, so a bad
    ' link leaves the automation idle.
    ChangeSection(SECTION.LOGIN)
    Me.TimerMain.Enabled = True
  End Sub

  Private Sub ButtonStop_Click(sender As Object, e As EventArgs) Handles ButtonStop.Click
    ChangeSection(SECTION.WAIT)
  End Sub

  Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
    Dim help As String = MyCom.AppPath & "\履歴.lnk"
    If System.IO.File.Exists(help) Then
      MySys.LaunchApplication_by_File(help, "", True, ProcessWindowStyle.Normal, False)
    Else
      Browser_OpenByExternal(BrowserEd, UrlTopPage)
    End If
  End Sub

  Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
    Me.Close()
  End Sub

  Private Sub CheckTimer_CheckedChanged(sender As Object, e As EventArgs) Handles CheckTimer.CheckedChanged
    If CheckTimer.Checked Then
      CheckTimer.Image = My.Resources.TIMER_ON
      ' Unchecking does not stop TimerStart, but its tick does nothing while the box is unchecked.
      Me.TimerStart.Enabled = True
    Else
      CheckTimer.Image = My.Resources.TIMER_OFF
    End If
  End Sub

  Private Sub Text_TextChanged(sender As Object, e As EventArgs) _
 Handles TextLink.TextChanged, TextVenueName.TextChanged, TextTicketNumber.TextChanged, TextPW.TextChanged
    Dim tbox As TextBox = CType(sender, TextBox)
    ' Assigning Text raises TextChanged again (under Mono even when the text is the same), so
    ' the text is assigned only when CorrectSecurityCode changed it.
    Dim Txt As String = MyStr.CorrectSecurityCode(tbox.Text)
    If tbox.Text <> Txt Then tbox.Text = Txt
  End Sub

  Private Sub Text_Enter(sender As Object, e As EventArgs) _
    Handles TextLink.Enter, TextVenueName.Enter, TextTicketNumber.Enter, TextPW.Enter
    CType(sender, TextBox).SelectAll()
    ' Records that focus has just arrived, so the mouse-down of a focusing click can select the
    ' text again.
    Me.DoJustFocus = True
  End Sub

  Private Sub Text_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles TextLink.MouseDown, TextVenueName.MouseDown, TextTicketNumber.MouseDown, TextPW.MouseDown
    If Me.DoJustFocus Then
      ' A click that gives focus places the caret and loses the selection made in Enter, so the
      ' whole text is selected again on that first mouse-down only; later clicks place the caret
      ' normally.
      CType(sender, TextBox).SelectAll()
      Me.DoJustFocus = False
    End If
  End Sub

  Private Sub WebMain_SourceChanged(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2SourceChangedEventArgs) Handles WebMain.SourceChanged
    'Webから受信したSourceチェンジイベント
    Me.TsComboUrl.Text = Me.WebMain.Source.ToString
  End Sub

  Private Sub WebMain_NavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs) Handles WebMain.NavigationStarting
    Me.TsLabelBusy.Image = Me.ImageListLamp.Images("LAMP_ON")
  End Sub

  Private Sub WebMain_NavigationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) Handles WebMain.NavigationCompleted
    Me.TsLabelBusy.Image = Me.ImageListLamp.Images("LAMP_OFF")
    '-- 以下、ページロードイベントが終了したら自動で聞きます --
    Select Case SectionMode
      Case SECTION.MY_PAGE
        '次は予約ボタンを押します
        Dim pageUri As New Uri(Me.WebMain.CoreWebView2.Source)
        WebMain.CoreWebView2.Navigate(pageUri.GetLeftPart(UriPartial.Authority) & "/reservation/calendar")
        ChangeSection(SECTION.BEFORE_RESERVE)

      Case SECTION.BEFORE_RESERVE
        ' The calendar page has finished loading, so the timer's reservation step can now run on
        ' it.
        ChangeSection(SECTION.RESERVE)

    End Select
  End Sub

  Private Sub CoreWebView2_NewWindowRequested(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
    ' Setting Handled stops WebView2 from opening its own popup window; the link goes to the
    ' external browser instead.
    e.Handled = True
    Browser_OpenByExternal(BrowserEd, e.Uri.ToString)
  End Sub

  Private Sub CoreWebView2_DocumentTitleChanged(sender As Object, e As Object)
    Me.TsLabelTitle.Text = "[ " & Me.WebMain.CoreWebView2.DocumentTitle & " ]"
  End Sub

  Private Sub CoreWebView2_HistoryChanged(sender As Object, e As Object)
    Me.TsButtonBack.Enabled = Me.WebMain.CanGoBack
    Me.TsButtonForward.Enabled = Me.WebMain.CanGoForward
  End Sub

  Private Sub MessageReceived(sender As Object, args As Microsoft.Web.WebView2.Core.CoreWebView2WebMessageReceivedEventArgs) _
    Handles WebMain.WebMessageReceived
    ' Only non-empty string messages from the page are passed on to MyEdg.
    Dim msg As String = args.TryGetWebMessageAsString
    If msg <> "" Then
      MyEdg.Message_Add(msg)
    End If
  End Sub

  Private Sub TimerMain_Tick(sender As Object, e As EventArgs) Handles TimerMain.Tick
    ' The timer stays off while a section step runs, so a slow step cannot be re-entered by the
    ' next tick.
    TimerMain.Enabled = False
    Select Case SectionMode
      Case SECTION.LOGIN
        Section_Login()
      Case SECTION.MY_PAGE
        If Not WebMain.CoreWebView2.Source Like "*/mypage" Then
          '本来はなおるはずのエラー発生。再度ログインし直す
          ChangeSection(SECTION.ERROR_LOGIN)
          Exit Sub
        End If
      Case SECTION.RESERVE
        Section_Reserve()
      Case SECTION.VENUE
        Section_Venue()
      Case SECTION.DECIDE
        Section_Decide()
      Case Else
        '何もしない
    End Select
    TimerMain.Enabled = True
  End Sub

  Private Sub TimerStart_Tick(sender As Object, e As EventArgs) Handles TimerStart.Tick
    ' Only the time of day is compared, so with the picker at 09:00 the first tick at 09:00 or
    ' later, on any date, starts the run; the timer turns itself off first so the start fires only
    ' once.
    If Me.CheckTimer.Checked AndAlso MyCom.GetTimeOnly(Me.DtPickerStart.Value) <= MyCom.GetTimeOnly(Now) Then
      Me.TimerStart.Enabled = False
      ButtonStart_Click(Nothing, Nothing)
    End If
  End Sub

End Class
