Imports WakuVaccine
Imports WakuVaccine.Program

''' <summary>The booking run, through the window as the program starts it, against the site stand-in.</summary>
Public Class BookingTests
    ''' <summary>
    ''' TICKET and BIRTH are the login pair the successful runs use; the wrong-birth test differs
    ''' from BIRTH only in its last digit.
    ''' </summary>
    Private Const TICKET As String = "1234567890"
    Private Const BIRTH As String = "19600401"

    ''' <summary>
    ''' The four fields are set and Start now is clicked inside one invoke on the window's thread,
    ''' so the click sees the values just written.
    ''' </summary>
    Private Shared Sub StartNow(A As App, S As Site, Pw As String, Venue As String)
        A.Run(Sub()
                  A.Form.TextLink.Text = S.Url
                  A.Form.TextTicketNumber.Text = TICKET
                  A.Form.TextPW.Text = Pw
                  A.Form.TextVenueName.Text = Venue
                  A.Form.ButtonStart.PerformClick()
              End Sub)
    End Sub

    <Fact>
    Public Sub AKnownTicketAndAVenueReachTheVenuesCalendar()
        Using S As New Site, A As New App
            StartNow(A, S, BIRTH, "市民病院")
            ' The >= lets the wait end on FINISH or any later section, and the next assertion then
            ' tells FINISH apart from those.
            App.Wait(Function() SectionMode >= SECTION.FINISH, 60)
            Assert.Equal(SECTION.FINISH, SectionMode)
            Assert.Equal(7, A.Run(Function() A.Form.PBar.Value))
            Assert.StartsWith("カレンダーが表示されました。", A.Run(Function() A.Form.LabelProg.Text))
            ' The venue form sends a GET to /reservation/select, so waiting for that path keeps
            ' the HTML from being read off an earlier page.
            App.Wait(Function() A.Run(Function() A.Form.WebMain.Source.AbsolutePath = "/reservation/select"))
            ' Run returns the Task built on the window's thread, and .Result then blocks only the
            ' test thread, leaving the window's thread free to finish the task.
            Dim Html As String = A.Run(Function() MyEdg.GetHTML(A.Form.WebMain)).Result
            Assert.Contains("市民病院", Html)
            Assert.Contains("2025-07-09", Html)
        End Using
    End Sub

    <Fact>
    Public Sub AWrongBirthDateEndsInTheLoginError()
        Using S As New Site, A As New App
            ' The birth date is one day off, so the site's check of the birth date fails and
            ' /login answers 403.
            StartNow(A, S, "19600402", "市民病院")
            App.Wait(Function() SectionMode = SECTION.ERROR_LOGIN, 60)
            Assert.StartsWith("ログインに失敗しました。", A.Run(Function() A.Form.LabelProg.Text))
            ' After the failed login the main pane is still on the site's root, where the login
            ' page is served.
            Assert.Equal(S.Url, A.Run(Function() A.Form.WebMain.Source.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub AVenueWithNoFreeDatesEndsInTheVenueError()
        Using S As New Site, A As New App
            ' The site's search lists only venues with at least one free date, so this venue gives
            ' no result rows.
            StartNow(A, S, BIRTH, "北クリニック")
            App.Wait(Function() SectionMode = SECTION.ERROR_VENUE, 60)
            Assert.StartsWith("接種可能な施設が見つかりませんでした。", A.Run(Function() A.Form.LabelProg.Text))
        End Using
    End Sub

    <Fact>
    Public Sub StopNowEndsTheRun()
        Using S As New Site, A As New App
            StartNow(A, S, BIRTH, "市民病院")
            ' Stop is clicked straight after Start now, while the run is still early.
            A.Run(Sub() A.Form.ButtonStop.PerformClick())
            Assert.StartsWith("中断しました。", A.Run(Function() A.Form.LabelProg.Text))
            ' The 4 s pause gives a run that was not really stopped time to move SectionMode away
            ' from WAIT or navigate the pane.
            Thread.Sleep(4000)
            Assert.Equal(SECTION.WAIT, SectionMode)
            Assert.Equal(S.Url, A.Run(Function() A.Form.WebMain.Source.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub TheLampAndTheTitleFollowThePage()
        Using S As New Site, A As New App
            Dim Lamps As New List(Of Color)
            A.Run(Sub()
                      ' The lamp colour is recorded at each navigation start, because by the time
                      ' the title shows, the lamp is already off again.
                      AddHandler A.Form.WebMain.NavigationStarting, Sub() Lamps.Add(App.Colour(A.Form.TsLabelBusy.Image))
                      A.Form.WebMain.CoreWebView2.Navigate(S.Url)
                  End Sub)
            ' The title label wraps the page's title in brackets, and ログイン is the title the site
            ' sends for its root page.
            App.Wait(Function() A.Run(Function() A.Form.TsLabelTitle.Text = "[ ログイン ]"))
            App.Wait(Function() A.Run(Function() App.Colour(A.Form.TsLabelBusy.Image) = App.Colour(A.Form.ImageListLamp.Images("LAMP_OFF"))))
            Assert.Contains(A.Run(Function() App.Colour(A.Form.ImageListLamp.Images("LAMP_ON"))), Lamps)
        End Using
    End Sub

    <Fact>
    Public Sub ALinkThatOpensANewWindowGoesToTheOutsideBrowser()
        Dim Got As String = App.RecordOutsideBrowser()
        Using S As New Site, A As New App
            Dim Asked As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs = Nothing
            A.Run(Sub()
                      AddHandler A.Form.WebMain.CoreWebView2.NewWindowRequested, Sub(o, e) Asked = e
                      A.Form.WebMain.CoreWebView2.Navigate(S.Url)
                  End Sub)
            App.Wait(Function() A.Run(Function() A.Form.TsLabelTitle.Text = "[ ログイン ]"))
            ' link_help has target=_blank, so the click raises NewWindowRequested instead of
            ' navigating the pane.
            A.Run(Function() A.Form.WebMain.ExecuteScriptAsync("document.getElementById('link_help').click();"))
            App.Wait(Function() Asked)
            Assert.Equal(S.Url & "help", Asked.Uri)
            ' Handled being True shows the program stopped WebView2 from opening its own window,
            ' and the recorded xdg-open call shows where the URL went instead.
            Assert.True(Asked.Handled)
            Assert.Equal(S.Url & "help", App.Handed(Got))
        End Using
    End Sub
End Class
