' Automates a multi-step booking flow in an embedded WebView2 page and persists the form's
' settings. Init_All builds the top-page URL and the external browser path. LoadInit and SaveInit
' read and write window geometry and option values under matching section/key pairs. ChangeSection
' moves the shared SectionMode forward, resets the per-section flags and updates the label, sound
' and progress bar. The Section_* handlers each act on the current page, confirm what they wrote
' by reading it back, and call ChangeSection to hand over to the next step.
Imports System.Web
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

Module Program
    ''' <summary>
    ''' Values from WAIT through FINISH are the progress-bar positions 0 to 7. MAX is 8, so the
    ''' error values (9 and 10) fall above it and ChangeSection leaves the bar where it was for
    ''' them.
    ''' </summary>
    Public Enum SECTION
        WAIT
        LOGIN
        MY_PAGE
        BEFORE_RESERVE
        RESERVE
        VENUE
        DECIDE
        FINISH
        MAX

        'ERROR
        ERROR_LOGIN
        ERROR_VENUE
    End Enum

    Public Const LIMIT_TIMEOUT As Integer = 1000

    Public IgnoreEvent As Boolean

    ''' <summary>
    ''' Holds the current step; ChangeSection is the only code here that writes it.
    ''' </summary>
    Public SectionMode As SECTION = SECTION.LOGIN

    ''' <summary>
    ''' Per-section confirmation flags. ChangeSection clears all three, so each section starts
    ''' unconfirmed and a handler called again skips fields it has already verified.
    ''' </summary>
    Private FlgEndInputID As Boolean = False
    Private FlgEndInputPW As Boolean = False
    Private FlgEndCheckBox As Boolean = False


    Public Const URL_VERSION As String = "https://www.vendor.example/Version/Vaccine/TopPage_v"
    Public Const URL_ADS As String = "https://www.vendor.example/Version/Vaccine/TopPage_Ads.htm"


    Public UrlTopPage, BrowserEd As String

    ''' <summary>
    ''' Must run before LoadInit and SaveInit, since it calls MyCom.InitCommon first.
    ''' </summary>
    Public Sub Init_All()

        'FORM COM INITIALIZE
        Call MyCom.InitCommon(1)

        '--Check Version--
        UrlTopPage = URL_VERSION & MyCom.Get_ReedNum(My.Application.Info.Version.Major, "0", 2) & CStr(My.Application.Info.Version.Minor) & CStr(My.Application.Info.Version.Build) & ".htm"

        '--Set Path for Browser--
        If MySys.Windows_GetVersionCode < 10 Then
            '-EDGE-
            BrowserEd = MySys.GetAppFolder("ED") & "\" & MySys.GetAppExeName("ED")
            ' A missing file leaves BrowserEd empty, and Browser_OpenByExternal then launches the
            ' URL by itself.
            If System.IO.File.Exists(BrowserEd) = False Then
                BrowserEd = ""
            End If
        Else
            '-EDGE-
            BrowserEd = MySys.GetAppFolder("ED")
        End If

    End Sub

    ''' <summary>
    ''' LoadInit puts these prompts into the text boxes when no stored value exists.
    ''' </summary>
    Public Const DEFAULT_LINK As String = "各自治体のＨＰに掲載の予約サイトのリンクをそのままコピペして下さい。"
    Public Const DEFAULT_TICKET_NUMBER As String = "接種券に記載の番号を入力してください。"
    Public Const DEFAULT_PW As String = "生年月日を８桁で入力してください。YYYYMMDD。"
    Public Const DEFAULT_VENUE As String = "会場名を""検索結果が１件になる様に""入力して下さい。"

    Public Sub LoadInit()
        With FormMain
            Dim Init_Width, Init_Height As Integer

            ' The default size is capped at 1200 pixels wide and takes the full screen height. On
            ' a 1920-wide screen the default is 1200 wide, centred at left (1920 - 1200) \ 2 =
            ' 360.
            Init_Width = Math.Min(1200, Screen.PrimaryScreen.Bounds.Width)
            Init_Height = Screen.PrimaryScreen.Bounds.Height

            .Visible = False 'RE-LOAD FOR COMMON-DIALOG
            Call MyFrm.Window_MoveInScreen(FormMain, MyCom.InitialGetInt("FORM MAIN", "LEFT", (Screen.PrimaryScreen.Bounds.Width - Init_Width) \ 2, ""), MyCom.InitialGetInt("FORM MAIN", "TOP", (Screen.PrimaryScreen.Bounds.Height - Init_Height) \ 2, ""), MyCom.InitialGetInt("FORM MAIN", "WIDTH", Init_Width, ""), MyCom.InitialGetInt("FORM MAIN", "HEIGHT", Init_Height, ""))
        End With

        With FormMain
            .TextLink.Text = MyCom.InitialGet("OPTION", "LINK", DEFAULT_LINK, "")
            .TextTicketNumber.Text = MyCom.InitialGet("OPTION", "TICKET NUMBER", DEFAULT_TICKET_NUMBER, "")
            .TextPW.Text = MyCom.InitialGet("OPTION", "PASSWORD", DEFAULT_PW, "")
            .TextVenueName.Text = MyCom.InitialGet("OPTION", "VENUE NAME", DEFAULT_VENUE, "")
            ' The default DateTime goes through CStr and then back through CDate, so the stored
            ' text must parse under the current culture.
            .DtPickerStart.Value = CDate(MyCom.InitialGet("OPTION", "TIME", CStr(New DateTime(2021, 6, 6, 9, 0, 0)), ""))

        End With
    End Sub
    ''' <summary>
    ''' Writes the same section/key pairs that LoadInit reads. Renaming a key on only one side loses
    ''' that setting.
    ''' </summary>
    Public Sub SaveInit()
        With FormMain
            Call MyCom.InitialPut("FORM MAIN", "LEFT", .Left, "")
            Call MyCom.InitialPut("FORM MAIN", "TOP", .Top, "")
            Call MyCom.InitialPut("FORM MAIN", "WIDTH", .Width, "")
            Call MyCom.InitialPut("FORM MAIN", "HEIGHT", .Height, "")
        End With
        With FormMain
            Call MyCom.InitialPut("OPTION", "LINK", .TextLink.Text, "")
            Call MyCom.InitialPut("OPTION", "TICKET NUMBER", .TextTicketNumber.Text, "")
            Call MyCom.InitialPut("OPTION", "PASSWORD", .TextPW.Text, "")
            Call MyCom.InitialPut("OPTION", "VENUE NAME", .TextVenueName.Text, "")
            Call MyCom.InitialPut("OPTION", "TIME", .DtPickerStart.Value, "")
        End With
    End Sub

    Public Sub Browser_OpenByExternal(ByVal Path As String, ByVal Url As String)

        ' For the "microsoft-edge:" scheme, the prefix and URL are joined into one string to
        ' launch. Other paths are quoted and take the URL as an argument.
        If (StrConv(Path, VbStrConv.Lowercase) = "microsoft-edge:") Then
            '----SPECIAL----
            Call MySys.LaunchApplication_by_File(Path & Url, "", False, ProcessWindowStyle.Normal, False)
        Else
            If Path = "" Then
                Call MySys.LaunchApplication_by_File(Url, "", False, ProcessWindowStyle.Normal, False)
            Else
                ' The warning appears only in this branch. A failure of the other two launches
                ' goes unreported.
                If MySys.LaunchApplication_by_File("""" & Path & """", Url, False, ProcessWindowStyle.Normal, False) = False Then
                    MsgBox("外部ブラウザを起動できませんでした。パスが間違っているなどの可能性が考えられるのでもう一度確認して下さい。", MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub

    Public Sub ChangeSection(ByVal Sec As SECTION)
        SectionMode = Sec

        FlgEndInputID = False
        FlgEndInputPW = False
        FlgEndCheckBox = False

        ' Clears earlier read-backs so the new section cannot match a value left over from the
        ' previous one.
        Call MyEdg.Message_Clear()

        Dim TextLabel As String = ""
        Dim ColorForeLabel As Color = SystemColors.ButtonHighlight
        Dim ColorBackLabel As Color = SystemColors.ControlDarkDark
        Dim TextPath As String
        Select Case SectionMode
            Case SECTION.WAIT
                TextLabel = "中断しました。以降は自分で操作して下さい..."
            Case SECTION.LOGIN
                TextLabel = "ログイン画面で、ログインしようとしています..."
                TextPath = MyCom.AppPath & "\SE\Start.wav"
                Call MyMed.SoundPlay(TextPath)
            Case SECTION.MY_PAGE
                TextLabel = "マイページに入りました..."
            Case SECTION.BEFORE_RESERVE
                TextLabel = "予約画面へ移動します..."
            Case SECTION.RESERVE
                TextLabel = "ワクチン予約ボタンを押します..."
            Case SECTION.VENUE
                TextLabel = "会場検索中です..."
            Case SECTION.DECIDE
                TextLabel = "会場決定しました..."
            Case SECTION.FINISH
                TextLabel = "カレンダーが表示されました。ここからは、手動で日にちを選んで予約して下さい！！"
                ColorForeLabel = Color.FromArgb(255, 223, 223)
                TextPath = MyCom.AppPath & "\SE\Complete.wav"
                Call MyMed.SoundPlay(TextPath)
            Case SECTION.ERROR_LOGIN
                TextLabel = "ログインに失敗しました。接種券番号やパスワードを見直して下さい。或いは、開始時間前です。"
                ColorForeLabel = Color.FromArgb(255, 255, 191)
                TextPath = MyCom.AppPath & "\SE\Failure_Login.wav"
                Call MyMed.SoundPlay(TextPath)
            Case SECTION.ERROR_VENUE
                TextLabel = "接種可能な施設が見つかりませんでした。予約枠が追加されるまで待つか、接種会場名を再考して下さい。"
                ColorForeLabel = Color.FromArgb(255, 255, 191)
                TextPath = MyCom.AppPath & "\SE\Failure_Venue.wav"
                Call MyMed.SoundPlay(TextPath)
        End Select

        FormMain.LabelProg.Text = TextLabel
        FormMain.LabelProg.ForeColor = ColorForeLabel
        FormMain.LabelProg.BackColor = ColorBackLabel

        ' Error sections skip this, leaving the bar at the last good step.
        If Sec <= SECTION.MAX Then
            FormMain.PBar.Value = SectionMode
            FormMain.PBar.Refresh()
        End If

        ' Lets the label and bar repaint before control goes back to the caller.
        Call Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Each field is written and then requested back. It counts as done only when the read-back
    ''' equals the text box. If it does not match, the flag stays False and a later call retries
    ''' just that field.
    ''' </summary>
    Public Sub Section_Login()
        If FlgEndInputID = False Then
            Call MyEdg.SetElementValueByID(FormMain.WebMain, "login_id", FormMain.TextTicketNumber.Text, "value")
            Call MyEdg.GetElementValueByID(FormMain.WebMain, "login_id", "value")
            If MyEdg.Message_Get("login_id") = FormMain.TextTicketNumber.Text Then
                FlgEndInputID = True
            End If
        End If

        If FlgEndInputPW = False Then
            ' The password goes in as a single-quoted literal through the by-name setter, unlike
            ' the ID, which uses the by-ID value setter.
            Call MyEdg.SetElementByName(FormMain.WebMain, "login_pwd", 0, "'" & FormMain.TextPW.Text & "'", "value")
            Call MyEdg.GetElementValueByName(FormMain.WebMain, "login_pwd", 0, "value")
            If MyEdg.Message_Get("login_pwd") = FormMain.TextPW.Text Then
                FlgEndInputPW = True
            End If
        End If

        ' The checkbox is set and login is clicked only after both fields are confirmed.
        If (FlgEndInputID) And (FlgEndInputPW) Then
            Call MyEdg.SetElementByName(FormMain.WebMain, "prio_tgt", 0, "true", "checked")
            Call MyEdg.ClickElementByID(FormMain.WebMain, "btn_login")
            Call ChangeSection(SECTION.MY_PAGE)  'NEXT SECTION
        End If
    End Sub

    ''' <summary>
    ''' The button's own id is read back as a presence test. It is clicked only once the element
    ''' reports that id, which means the page has it.
    ''' </summary>
    Public Sub Section_Reserve()
        Call MyEdg.GetElementValueByID(FormMain.WebMain, "btn_Search_Medical", "id")
        If MyEdg.Message_Get("btn_Search_Medical") = "btn_Search_Medical" Then
            Call MyEdg.ClickElementByID(FormMain.WebMain, "btn_Search_Medical")
            Call ChangeSection(SECTION.VENUE)  'NEXT SECTION
        End If
    End Sub

    Public Sub Section_Venue()
        ' Reuses FlgEndInputID for the venue field; ChangeSection has already cleared it on
        ' entering VENUE.
        If FlgEndInputID = False Then
            Call MyEdg.SetElementValueByID(FormMain.WebMain, "medical_institution_name", FormMain.TextVenueName.Text, "value")
            Call MyEdg.GetElementValueByID(FormMain.WebMain, "medical_institution_name", "value")
            If MyEdg.Message_Get("medical_institution_name") = FormMain.TextVenueName.Text Then
                FlgEndInputID = True
            End If
        End If

        If FlgEndInputID Then
            Call MyEdg.ClickElementByID(FormMain.WebMain, "btn_search_medical")
            Call ChangeSection(SECTION.DECIDE)  'NEXT SECTION
        End If
    End Sub

    ''' <summary>
    ''' Async Sub, so callers cannot await it. The HTML arrives after the await, and if it is
    ''' Nothing nothing happens.
    ''' </summary>
    Async Sub Section_Decide()

        Dim Html As String = Await MyEdg.GetHTML(FormMain.WebMain)
        If Html IsNot Nothing Then
            ' InStr returns the match position, and any non-zero position counts as True,
            ' selecting the no-venue error.
            If InStr(1, Html, "予約できる接種会場はありません") Then
                Call ChangeSection(SECTION.ERROR_VENUE)

            Else

                If FlgEndCheckBox = False Then
                    ' Checks the first radio button, index 0, of the results table. It proceeds
                    ' only when "checked" reads back as "true".
                    Call MyEdg.SetElementByName(FormMain.WebMain, "search_medical_table_radio", 0, "true", "checked")
                    Call MyEdg.GetElementValueByName(FormMain.WebMain, "search_medical_table_radio", 0, "checked")
                    If MyEdg.Message_Get("search_medical_table_radio") = "true" Then
                        FlgEndCheckBox = True
                    End If
                End If

                If FlgEndCheckBox Then
                    Call MyEdg.ClickElementByID(FormMain.WebMain, "btn_select_medical")
                    Call ChangeSection(SECTION.FINISH)  'NEXT SECTION
                End If
            End If
        End If

    End Sub


End Module
