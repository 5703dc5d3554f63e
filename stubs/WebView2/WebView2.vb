' Stand-in for the Edge WebView2 control (Microsoft.Web.WebView2.WinForms), driving Debian's
' headless Chromium through chromedriver (Selenium). The control shows a screenshot of its page.
Imports System.ComponentModel
Imports Microsoft.Web.WebView2.Core
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

Namespace Microsoft.Web.WebView2.WinForms

  ''' <summary>
  ''' One headless Chromium session per control. Driver calls run off the UI thread, one at a time;
  ''' a 100 ms timer polls the page and raises the events on the UI thread.
  ''' </summary>
  Public Class WebView2
    Inherits Control
    Implements ISupportInitialize

    ' Runs first in every document (the poll adds it to pages that missed it, such as error pages):
    ' an id for the document and window.chrome.webview.postMessage queueing onto a page array.
    Private Const Hook As String = "window.__wv2doc=Math.random().toString(36).slice(2);window.__wv2q=[];" &
      "window.chrome=window.chrome||{};window.chrome.webview={postMessage:function(m){" &
      "window.__wv2q.push(typeof m==='string'?m:JSON.stringify(m));}};"
    Private Const PollJs As String = "if(!window.__wv2doc){" & Hook & "}var q=window.__wv2q;window.__wv2q=[];" &
      "return [location.href,document.readyState,document.title,window.__wv2doc,q];"
    Private Const EvalJs As String = "try{var r=(0,eval)(arguments[0]);var j=JSON.stringify(r);" &
      "return j===undefined?'null':j;}catch(e){return 'null';}"

    Private Shared ReadOnly Live As New List(Of WebView2)
    Private Shared exitHooked As Boolean

    Private ReadOnly gate As New SemaphoreSlim(1, 1)
    Private ReadOnly poller As New System.Windows.Forms.Timer With {.Interval = 100}
    Private startTask, startWork As Task
    Private core As CoreWebView2
    Private driver As ChromeDriver
    Private profile, mainHandle As String
    Private closed, polling As Boolean
    Private pending As Uri
    ' What the UI thread has seen of the page.
    Friend Href As String = "about:blank", Title As String = ""
    Private lastDoc, startDoc As String
    Private loading, back, fwd As Boolean
    ' What the worker has seen (for history look-ups, screenshots and new windows).
    Private seenKey, shotKey As String
    Private ReadOnly popupSeen As New Dictionary(Of String, Date)

    Private Class Snapshot
      Public Href, Ready, Title, Doc As String
      Public Messages As New List(Of String), Popups As New List(Of String)
      Public History, Back, Fwd As Boolean
      Public Shot As Byte()
    End Class

    Public Event SourceChanged As EventHandler(Of CoreWebView2SourceChangedEventArgs)
    Public Event NavigationStarting As EventHandler(Of CoreWebView2NavigationStartingEventArgs)
    Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)
    Public Event WebMessageReceived As EventHandler(Of CoreWebView2WebMessageReceivedEventArgs)

    Public Sub New()
      DoubleBuffered = True
      BackgroundImageLayout = ImageLayout.Zoom
      AddHandler poller.Tick, AddressOf Poll
    End Sub

    <Browsable(False)> Public Property CreationProperties As CoreWebView2CreationProperties
    Public Property ZoomFactor As Double = 1.0

    Public Property DefaultBackgroundColor As Color
      Get
        Return BackColor
      End Get
      Set(value As Color)
        BackColor = value
      End Set
    End Property

    <Browsable(False)> Public ReadOnly Property CoreWebView2 As CoreWebView2
      Get
        Return core
      End Get
    End Property

    ''' <summary>Set before the session is ready, it starts the session and navigates once ready.</summary>
    <Browsable(False)> Public Property Source As Uri
      Get
        Return New Uri(Url)
      End Get
      Set(value As Uri)
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        If core IsNot Nothing Then
          core.Navigate(value.AbsoluteUri)
        Else
          pending = value
          EnsureCoreWebView2Async()
        End If
      End Set
    End Property

    ''' <summary>The page's URL; the one being opened until the page reports it, and kept when it fails to open.</summary>
    Friend ReadOnly Property Url As String
      Get
        Return If(pending IsNot Nothing, pending.AbsoluteUri, Href)
      End Get
    End Property

    Public ReadOnly Property CanGoBack As Boolean
      Get
        Return back
      End Get
    End Property

    Public ReadOnly Property CanGoForward As Boolean
      Get
        Return fwd
      End Get
    End Property

    ''' <summary>Starts the Chromium session once; later calls return the same task.</summary>
    Public Function EnsureCoreWebView2Async(Optional environment As CoreWebView2Environment = Nothing) As Task
      If startTask Is Nothing Then startTask = StartAsync()
      Return startTask
    End Function

    Private Async Function StartAsync() As Task
      Dim w = Math.Max(Width, 400), h = Math.Max(Height, 300)
      SyncLock Live
        Live.Add(Me)
        If Not exitHooked Then
          exitHooked = True
          AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf ShutdownAll
          AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf ShutdownAll ' test runners' domains
        End If
      End SyncLock
      startWork = Task.Run(Sub() StartDriver(w, h))
      Await startWork
      core = New CoreWebView2(Me)
      poller.Start()
      If pending IsNot Nothing Then Go(pending.AbsoluteUri)
    End Function

    Private Sub StartDriver(w As Integer, h As Integer)
      Dim service = ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver")
      service.HideCommandPromptWindow = True
      service.SuppressInitialDiagnosticInformation = True
      profile = Path.Combine(Path.GetTempPath(), "webview2-" & Guid.NewGuid().ToString("N"))
      Dim o As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium",
        .PageLoadStrategy = PageLoadStrategy.None, .UnhandledPromptBehavior = UnhandledPromptBehavior.Accept}
      o.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run",
        "--disable-background-networking", "--disable-component-update", "--disable-sync",
        $"--window-size={w},{h}", "--user-data-dir=" & profile)
      Dim extra = Environment.GetEnvironmentVariable("WEBVIEW2_ADDITIONAL_BROWSER_ARGUMENTS")
      If extra <> "" Then o.AddArguments(extra.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
      Dim d As New ChromeDriver(service, o, TimeSpan.FromSeconds(60))
      d.ExecuteCdpCommand("Page.addScriptToEvaluateOnNewDocument", New Dictionary(Of String, Object) From {{"source", Hook}})
      d.Navigate().GoToUrl("about:blank") ' the first tab may hold a slow new-tab page
      Viewport(d, w, h)
      lastDoc = CStr(CType(d.ExecuteScript(PollJs), IList)(3)) ' the starting page raises no events
      SyncLock Live
        If Not closed Then
          driver = d
          mainHandle = d.CurrentWindowHandle
          Return
        End If
      End SyncLock
      Quit(d) ' disposed while starting
    End Sub

    ' The page's viewport is the control's size, so the picture fits it.
    Private Shared Sub Viewport(d As ChromeDriver, w As Integer, h As Integer)
      d.ExecuteCdpCommand("Emulation.setDeviceMetricsOverride", New Dictionary(Of String, Object) From {
        {"width", w}, {"height", h}, {"deviceScaleFactor", 1}, {"mobile", False}})
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
      MyBase.OnResize(e)
      Dim w = Math.Max(Width, 400), h = Math.Max(Height, 300)
      If core IsNot Nothing Then
        Act(Sub()
              Viewport(driver, w, h)
              shotKey = Nothing ' take a new picture
            End Sub)
      End If
    End Sub

    ''' <summary>
    ''' Runs work on a worker thread, after the session is ready and any earlier call. Taking and
    ''' releasing the gate never needs the UI thread, so Dispose can wait for it there.
    ''' </summary>
    Private Async Function Run(Of T)(work As Func(Of T)) As Task(Of T)
      Await EnsureCoreWebView2Async()
      Await gate.WaitAsync().ConfigureAwait(False)
      Return Await Task.Run(Function()
                              Try
                                Return If(driver Is Nothing, Nothing, work())
                              Finally
                                gate.Release()
                              End Try
                            End Function)
    End Function

    Private Function Act(work As Action) As Task
      Return Run(Function()
                   Try
                     work()
                   Catch
                   End Try
                   Return True
                 End Function)
    End Function

    Friend Async Sub Go(url As String)
      pending = New Uri(url)
      loading = True
      startDoc = lastDoc
      RaiseEvent NavigationStarting(Me, New CoreWebView2NavigationStartingEventArgs())
      Await Act(Sub() driver.Navigate().GoToUrl(url)) ' failures show up as chrome-error pages
    End Sub

    Public Sub GoBack()
      Act(Sub() driver.ExecuteScript("history.back()"))
    End Sub

    Public Sub GoForward()
      Act(Sub() driver.ExecuteScript("history.forward()"))
    End Sub

    Public Sub [Stop]()
      Act(Sub() driver.ExecuteScript("window.stop()"))
    End Sub

    ''' <summary>The script's value as JSON text; "null" when it throws or gives no JSON value.</summary>
    Public Async Function ExecuteScriptAsync(script As String) As Task(Of String)
      Dim result As String = Nothing, s As Snapshot = Nothing
      Await Run(Function()
                  Try
                    result = CStr(driver.ExecuteScript(EvalJs, script))
                  Catch
                  End Try
                  s = Snap(True) ' delivers the messages the script posted
                  Return True
                End Function)
      Apply(s)
      Return If(result, "null")
    End Function

    Private Async Sub Poll(sender As Object, e As EventArgs)
      If polling Then Return
      polling = True
      Try
        Apply(Await Run(Function() Snap(False)))
      Finally
        polling = False
      End Try
    End Sub

    ' Worker side: reads the page state, drains the message array, closes new windows.
    Private Function Snap(shot As Boolean) As Snapshot
      Try
        Dim s As New Snapshot, r = CType(driver.ExecuteScript(PollJs), IList)
        s.Href = CStr(r(0)) : s.Ready = CStr(r(1)) : s.Title = CStr(r(2)) : s.Doc = CStr(r(3))
        If r(4) IsNot Nothing Then
          For Each m In CType(r(4), IEnumerable) : s.Messages.Add(CStr(m)) : Next
        End If
        Dim key = s.Doc & " " & s.Href
        If key <> seenKey Then
          seenKey = key
          Dim hist = CType(driver.ExecuteCdpCommand("Page.getNavigationHistory", New Dictionary(Of String, Object)), IDictionary)
          Dim i = CInt(hist("currentIndex")), n = CType(hist("entries"), ICollection).Count
          s.History = True : s.Back = i > 0 : s.Fwd = i < n - 1
        End If
        If s.Ready = "complete" AndAlso key <> shotKey Then shotKey = key : shot = True
        If shot Then s.Shot = driver.GetScreenshot().AsByteArray
        Dim hs = driver.WindowHandles
        If hs.Count > 1 Then
          Try
            For Each h In hs
              If h = mainHandle Then Continue For
              driver.SwitchTo().Window(h)
              Dim u = driver.Url
              If Not popupSeen.ContainsKey(h) Then popupSeen(h) = Date.Now
              ' Wait up to 2 s for the new window's URL to be known.
              If (u = "" OrElse u = "about:blank") AndAlso Date.Now - popupSeen(h) < TimeSpan.FromSeconds(2) Then Continue For
              driver.Close()
              popupSeen.Remove(h)
              s.Popups.Add(u)
            Next
          Finally
            driver.SwitchTo().Window(mainHandle)
          End Try
        End If
        Return s
      Catch
        Return Nothing
      End Try
    End Function

    ' UI side: raises the events for what changed since the last snapshot.
    Private Sub Apply(s As Snapshot)
      If s Is Nothing OrElse closed Then Return
      If s.Doc <> lastDoc Then
        ' A document that committed but was replaced before it completed (say, a script redirect).
        If loading AndAlso lastDoc <> startDoc Then Completed()
        If Not loading Then
          loading = True
          RaiseEvent NavigationStarting(Me, New CoreWebView2NavigationStartingEventArgs())
        End If
        startDoc = lastDoc
        lastDoc = s.Doc
      End If
      If s.Href <> Href Then
        Href = s.Href
        If Not Href.StartsWith("chrome-error:") Then pending = Nothing
        RaiseEvent SourceChanged(Me, New CoreWebView2SourceChangedEventArgs())
      End If
      If s.Title <> Title Then
        Title = s.Title
        core.OnTitle()
      End If
      If s.History Then
        back = s.Back : fwd = s.Fwd
        core.OnHistory()
      End If
      If s.Shot IsNot Nothing Then
        Dim old = BackgroundImage
        BackgroundImage = New Bitmap(New MemoryStream(s.Shot))
        If old IsNot Nothing Then old.Dispose()
      End If
      If loading AndAlso lastDoc <> startDoc AndAlso s.Ready = "complete" Then Completed()
      For Each m In s.Messages
        RaiseEvent WebMessageReceived(Me, New CoreWebView2WebMessageReceivedEventArgs With {.Message = m})
      Next
      ' The new window is already closed: there is nowhere to show it, handled or not.
      For Each u In s.Popups
        core.OnNewWindow(New CoreWebView2NewWindowRequestedEventArgs(u))
      Next
    End Sub

    Private Sub Completed()
      loading = False
      RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs())
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    ''' <summary>Quits Chromium and deletes its profile; also run for live sessions at process exit.</summary>
    Private Sub Shutdown()
      Dim d As ChromeDriver
      Try
        startWork?.Wait(15000) ' a session still starting is quit once it is up
      Catch
      End Try
      Dim got = gate.Wait(5000) ' let a running call finish
      SyncLock Live
        closed = True
        d = driver
        driver = Nothing
        Live.Remove(Me)
      End SyncLock
      If d IsNot Nothing Then Quit(d)
      If got Then gate.Release()
    End Sub

    Private Shared Sub ShutdownAll(sender As Object, e As EventArgs)
      Dim all As WebView2()
      SyncLock Live
        all = Live.ToArray()
      End SyncLock
      Array.ForEach(all, Sub(v) v.Shutdown())
    End Sub

    Private Sub Quit(d As ChromeDriver)
      Try
        d.Quit()
      Catch
      End Try
      For i = 1 To 5
        Try
          If Directory.Exists(profile) Then Directory.Delete(profile, True)
          Exit For
        Catch
          Thread.Sleep(200)
        End Try
      Next
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
      If disposing Then
        poller.Dispose()
        Shutdown()
      End If
      MyBase.Dispose(disposing)
    End Sub

  End Class

End Namespace
