' Holds the program's web helpers: it downloads bytes or text over HTTP with an optional proxy and
' user agent, drives and polls a WinForms WebBrowser control, and picks elements out of its
' HtmlDocument. It also scrapes links, tables and tags from raw HTML text, converts entities,
' builds small HTML tags and writes RSS 2.0 files. Module-level state ties the parts together:
' InitMyWeb stores the proxy and user agent that GetProxy and GetUserAgent hand to the
' HttpWebRequest downloads. WebBrowser_GetModeIE fills ModeIE and UserAgent, which
' SetDocumentModeForWebBrowserComponent, DownLoad and Download_ByDLL read afterwards, so it has to
' run first. The *Wait lookups repeat a plain lookup, sleeping through MyCom.WaitTime between
' tries, until they find a match or pass a millisecond limit. HtmlTagGet is the text parser under
' WebBrowser_GetLinks, HtmlTagGets and GetChart.
Imports System.IO
Imports System.Web

Module MyWeb

    ''' <summary>
    ''' Default for DownLoadGetTime's TimeLimit argument.
    ''' </summary>
    Private Const LIMIT_DEFAULT_TIMEOUT As Integer = 30 * 1
    ''' <summary>
    ''' Chunk size in bytes for each InternetReadFile call in Download_ByDLL. A 10000-byte body
    ''' arrives as 4096 + 4096 + 1808, and then a zero-byte read ends the loop.
    ''' </summary>
    Private Const SIZE_RECV_BUFFER As Integer = 4096

    ''' <summary>
    ''' Bit flags for WebBrowser_GetLinks, combined with Or; FULLPATH Or ONLY_UNIQUE is 33.
    ''' SORT_DOWN only reverses SORT_NAME or SORT_FILETYPE and has no effect alone.
    ''' </summary>
    Public Enum EnumWebLinkAbstract
        FULLPATH = 1    '? 絶対パス〜
        SORT_NAME = 2
        SORT_FILETYPE = 4
        SORT_DOWN = 8
        WITHOUT_BOOKMARK = 16
        ONLY_UNIQUE = 32
    End Enum

    ''' <summary>
    ''' Proxy address set through InitMyWeb; an empty string means none is assigned. DownLoad falls
    ''' back to it when given no proxy, DownLoadBinaryFile and DownLoadText set a proxy only when it
    ''' is non-empty, and Download_ByDLL chooses InternetOpen's access type by it.
    ''' </summary>
    Public AssignProxy As String = ""
    ''' <summary>
    ''' User agent that GetUserAgent returns for the "Default" argument of DownLoadBinaryFile and
    ''' DownLoadText. DownLoad and Download_ByDLL use the public UserAgent field instead.
    ''' </summary>
    Private AssignUserAgent As String = ""

    ''' <summary>
    ''' Major version of the installed browser engine as WebBrowser_GetModeIE reads it from the
    ''' registry. It stays 0 until that runs, which sends SetDocumentModeForWebBrowserComponent into
    ''' its Case Else branches.
    ''' </summary>
    Public ModeIE As Integer
    ''' <summary>
    ''' These three hold the registry values that the SetDocumentMode and SetMaxConnections routines
    ''' read. Each is replaced by the new value only when a write was requested and reported
    ''' success.
    ''' </summary>
    Public ModeIE_BrowserEmulation As Integer
    Public ModeIE_DocumentCompatibleMode As Integer
    Public ModeIE_MaxConnections As Integer
    ''' <summary>
    ''' Filled by WebBrowser_GetModeIE with a version-matched agent string. DownLoad sends it when
    ''' no Ua is given, and Download_ByDLL passes it to InternetOpen. Until then it is empty, and
    ''' DownLoad then sends no User-Agent header.
    ''' </summary>
    Public UserAgent As String
    Public DefaultWaitTime As Long

    ''' <summary>
    ''' These are the field indexes of a merge-file line as RssMakeAll reads it.
    ''' </summary>
    Private Const MCOL_PUBLISH_DATE As Integer = 1
    Private Const MCOL_TITLE As Integer = 2
    Private Const MCOL_LINK As Integer = 3
    Private Const MCOL_DESCRIPTION As Integer = 4
    ''' <summary>
    ''' MCOL_OTHER is the highest index read, so each merge line must split into at least six
    ''' tab-separated fields; field 0 is never read.
    ''' </summary>
    Private Const MCOL_OTHER As Integer = 5

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '!   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '!   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub InitMyWeb(Optional Pr As String = Nothing, Optional Ua As String = Nothing)

        '   Declare
        '   Initialize
        If Pr IsNot Nothing Then AssignProxy = Pr
        ' Nothing leaves the stored value as it is, while an empty string clears it, so
        ' InitMyWeb("") turns the proxy off.
        If Ua IsNot Nothing Then AssignUserAgent = Ua

        ' SecurityProtocolType values are distinct bit flags, so adding them equals Or-ing them.
        ' The setting is process-wide and applies to every later WebClient and HttpWebRequest
        ' connection, not only to those started from this module.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls _
                                             + System.Net.SecurityProtocolType.Tls11 _
                                             + System.Net.SecurityProtocolType.Tls12 _
                                             + System.Net.SecurityProtocolType.Tls13

        '   Make
        '   Output

    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '!   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '!   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function UrlDecode(Txt As String) As String
        '   Declare
        '   Initialize
        '   Make
        ' Percent-escapes are read as code page 932 bytes, so text escaped in another charset
        ' decodes wrongly.
        '   Output
        UrlDecode = HttpUtility.UrlDecode(Txt, System.Text.Encoding.GetEncoding(932))


    End Function

    Public Function UrlDecodeUTF8(Txt As String) As String

        ' HttpUtility.UrlDecode also turns "+" into a space in every decoder of this group; only
        ' the charset used to read the escaped bytes differs.
        UrlDecodeUTF8 = HttpUtility.UrlDecode(Txt, System.Text.Encoding.UTF8)

    End Function

    Public Function UrlDecodeEUC(Txt As String) As String

        ' Same decoding, with the escaped bytes read as code page 51932.
        UrlDecodeEUC = HttpUtility.UrlDecode(Txt, System.Text.Encoding.GetEncoding(51932))

    End Function
    Public Function UrlDecodeUnicode(Txt As String) As String

        ' Encoding.Unicode is UTF-16 little-endian, so each character takes two escaped bytes:
        ' "%41%00" decodes to "A".
        UrlDecodeUnicode = HttpUtility.UrlDecode(Txt, System.Text.Encoding.Unicode)

    End Function

    Public Function UrlDecodeJIS(Txt As String) As String

        ' Escaped bytes are read as code page 50220.
        UrlDecodeJIS = HttpUtility.UrlDecode(Txt, System.Text.Encoding.GetEncoding(50220))

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '!   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '!   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function DownLoad(Url As String,
                             Optional FileName As String = "",
                             Optional Pr As String = "",
                             Optional Ua As String = "") As Byte()

        '   Declare
        Dim ObjWeb As System.Net.WebClient
        ' Fetches Url with a WebClient and returns the body bytes, or Nothing when the download
        ' throws; no error text is kept. An empty Pr falls back to AssignProxy and an empty Ua to
        ' UserAgent, and a non-empty FileName also saves the bytes.
        Dim Dat() As Byte
        '   Initialize
        ObjWeb = New System.Net.WebClient
        Dat = Nothing
        '   Make
        If Pr = "" Then Pr = AssignProxy
        ' A Nothing proxy makes the WebClient connect directly, which bypasses the system proxy
        ' settings too.
        ObjWeb.Proxy = If(Pr = "", Nothing, New System.Net.WebProxy(Pr))

        ' Reload makes every call go to the server instead of being answered from a cache.
        ObjWeb.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.Reload)

        If Ua = "" Then Ua = UserAgent

        ' With both Ua and UserAgent empty, no User-Agent header is added at all.
        If Ua <> "" Then

            ObjWeb.Headers.Add("User-Agent", Ua)

        End If

        Try

            ' Any exception, an HTTP error status included, lands in the Catch below and gives
            ' Nothing.
            Dat = ObjWeb.DownloadData(Url)

        Catch ex As Exception

            ObjWeb.Dispose()
            Return Nothing

        End Try

        ' WriteAllBytes replaces an existing file of that name.
        If FileName <> "" Then

            System.IO.File.WriteAllBytes(FileName, Dat)

        End If
        ObjWeb.Dispose()
        '   Output
        DownLoad = Dat
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '!   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '!   修正日時    2010/09/04  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function DownLoadBinaryFileWithoutUserAgent(Url As String, Optional TimeOut As Integer = 100000, Optional FileName As String = "", Optional ByRef ErrMes As String = "") As Byte()

        ' Passing "" as Ua makes GetUserAgent return "", so the request goes out without a
        ' User-Agent header; the proxy still follows AssignProxy.
        Return DownLoadBinaryFile(Url, TimeOut, "", FileName, ErrMes)

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '!   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '!   修正日時    2010/09/04  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function DownLoadBinaryFile(Url As String, Optional TimeOut As Integer = 100000, Optional Ua As String = "Default", Optional FileName As String = "", Optional ByRef ErrMes As String = "") As Byte()

        '   Declare
        Dim ObjRq As System.Net.HttpWebRequest
        ' Fetches Url through HttpWebRequest and returns all body bytes, or Nothing with ErrMes
        ' set when the request or a read fails. TimeOut is in milliseconds, so the default 100000
        ' is 100 seconds. Ua follows GetUserAgent: "Default" means AssignUserAgent, "" means no
        ' header, and any other text is sent as given. Each call also sets the process-wide
        ' ServicePointManager.DefaultConnectionLimit to 6.
        Dim ObjRs As System.Net.HttpWebResponse
        Dim ObjSr As IO.Stream
        Dim DatSel() As Byte
        Dim ex As Exception
        Dim wex As System.Net.WebException

        '   Initialize
        System.Net.ServicePointManager.DefaultConnectionLimit = 6 ' 既定値 2
        '   Make
        ObjRq = CType(System.Net.HttpWebRequest.Create(Url), System.Net.HttpWebRequest)
        ObjRq.Timeout = TimeOut
        ' Without AssignProxy the request keeps the default proxy that HttpWebRequest takes from
        ' the system settings.
        If AssignProxy <> "" Then

            ObjRq.Proxy = New System.Net.WebProxy(AssignProxy)

        End If

        Ua = GetUserAgent(Ua)

        If Ua <> "" Then

            ObjRq.UserAgent = Ua

        End If

        ' GetResponse throws a WebException for an HTTP error status as well as for network
        ' faults, so a 404 also ends here, with ErrMes holding the message.
        Try

            ObjRs = CType(ObjRq.GetResponse, System.Net.HttpWebResponse)

        Catch ex

            ErrMes = ex.Message

            Return Nothing

        End Try

        ObjSr = ObjRs.GetResponseStream
        '   Initialize Dat
        DatSel = Nothing
        Try

            Dim DatBuf() As Byte
            Dim RcvSiz As Integer = 0
            Dim DatRcv As Integer
            ' Each pass allocates a fresh 100 KB buffer and grows DatSel by exactly the bytes
            ' read. With reads of 102400 and then 500 bytes, DatSel ends up 102900 bytes long. A
            ' read of 0 marks the end of the stream.
            Do

                ReDim DatBuf(100 * 1024 - 1)
                DatRcv = ObjSr.Read(DatBuf, 0, DatBuf.Length)

                If DatRcv > 0 Then
                    '    読み込めた時だけファイルにデータを書き込む
                    ReDim Preserve DatSel(RcvSiz + DatRcv - 1)
                    ' The buffer is cut to DatRcv bytes because CopyTo copies the whole source
                    ' array, which would overrun DatSel otherwise.
                    If DatRcv <> DatBuf.Length Then ReDim Preserve DatBuf(DatRcv - 1)
                    DatBuf.CopyTo(DatSel, RcvSiz)
                    RcvSiz += DatRcv

                End If

            Loop While DatRcv > 0

        Catch wex

            ' Only WebException is caught here; any other exception from Read leaves the function
            ' after the Finally block has run.
            ErrMes = wex.Message

            Return Nothing

        Finally

            ' The Finally block also runs for the Return Nothing above, so the request is aborted
            ' and the response closed on every path.
            ObjRq.Abort()
            ObjRs.Close()

        End Try

        ' A body of zero bytes leaves DatSel as Nothing.
        If FileName <> "" Then

            System.IO.File.WriteAllBytes(FileName, DatSel)

        End If
        '   Output
        DownLoadBinaryFile = DatSel
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/05/09  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function DownLoadGetTime(Url As String,
                                    Optional FileName As String = "",
                                    Optional FlgCur As Boolean = False,
                                    Optional TimeLimit As Long = LIMIT_DEFAULT_TIMEOUT,
                                    Optional ByRef PrgTim As Long = 0) As Byte()
        '   Declare
        Dim ObjWeb As Net.WebClient
        ' Downloads Url with a plain WebClient and returns the bytes. Unlike DownLoad it sets no
        ' proxy, user agent or cache policy and catches nothing, so a failed download throws to
        ' the caller. FlgCur shows the wait cursor.
        Dim Dat() As Byte
        '   Initialize
        ObjWeb = New Net.WebClient

        ObjWeb.CancelAsync()

        '   Make
        Dat = ObjWeb.DownloadData(Url)
        '   Save
        If FileName <> "" Then
            File.WriteAllBytes(FileName, Dat)

        End If
        '
        If FlgCur = True Then

            Cursor.Current = Cursors.WaitCursor

        End If
        ' The result is assigned only in the non-Nothing branch; otherwise the function returns
        ' Nothing.
        If IsNothing(Dat) = True Then
        Else
            If FileName <> "" Then
                File.WriteAllBytes(FileName, Dat)

            End If


            '   Output
            DownLoadGetTime = Dat

            If FlgCur = True Then

                Cursor.Current = Cursors.Default

            End If
        End If
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Download_ByDLL(Url As String,
                                   Optional FileName As String = "",
                                   Optional TimeLimit As Integer = Integer.MaxValue,
                                   Optional FlgDoe As Boolean = False) As Byte()

        '   Declare
        '   Initialize
        If Len(Url) = 0 Then Return Nothing
        '   Make
        If Not MyCom.IsDbg Then On Error GoTo L0

        ' Downloads Url through the InternetOpen, InternetOpenUrl and InternetReadFile calls of
        ' API, reading SIZE_RECV_BUFFER bytes at a time, and returns the bytes or Nothing. Outside
        ' debug mode any error jumps to L0, where open handles are closed and the function value
        ' stays unset, so the result is Nothing. TimeLimit bounds the read loop in milliseconds,
        ' and FlgDoe pumps messages between reads.
        Dim hInternetSession As Integer
        Dim hURL As Integer
        Dim RcvDat() As Byte

        ' With no proxy assigned, InternetOpen gets access type 0; otherwise it gets type 3 with
        ' AssignProxy as the proxy name. Both calls pass UserAgent, which is empty until
        ' WebBrowser_GetModeIE has run.
        If AssignProxy = "" Then

            hInternetSession = API.InternetOpen(UserAgent, 0, "", "", 0) '    INTERNET_OPEN_TYPE_PRECONFIG

        Else

            hInternetSession = API.InternetOpen(UserAgent, 3, AssignProxy, "", 0)

        End If

        ' A zero session handle skips everything and the function returns Nothing. The same
        ' TimeLimit value is handed to three session options before the URL is opened.
        If hInternetSession <> 0 Then
            '   TimeOut Set
            API.InternetSetOption(hInternetSession, 2, TimeLimit, MyStr.LenB(TimeLimit))
            API.InternetSetOption(hInternetSession, 6, TimeLimit, MyStr.LenB(TimeLimit))
            API.InternetSetOption(hInternetSession, 5, TimeLimit, MyStr.LenB(TimeLimit))
            '   ファイルダウンロード
            Application.DoEvents()
            ' A zero URL handle likewise skips the read loop, and L0 then closes the session.
            hURL = API.InternetOpenUrl(hInternetSession, Url, "", 0, &H84000000, 0)

            If hURL <> 0 Then

                Dim TimNow As Integer
                Dim iRet As Integer, RcvThs As Integer
                Dim Dat() As Byte
                Dim RcvSiz As Integer = 0

                TimNow = Environment.TickCount
                ' Bytes are appended before the exit tests, so a last partial chunk that comes
                ' with a failure result is still kept.
                Do

                    ReDim Dat(SIZE_RECV_BUFFER - 1)
                    iRet = API.InternetReadFile(hURL, Dat, SIZE_RECV_BUFFER, RcvThs)
                    ' With RcvSiz 0 and RcvThs 0 this ReDim gives an empty array rather than an
                    ' error, and Array.Copy of zero bytes does nothing.
                    ReDim Preserve RcvDat(RcvSiz + RcvThs - 1)
                    Array.Copy(Dat, 0, RcvDat, RcvSiz, RcvThs)
                    RcvSiz += RcvThs

                    If RcvThs = 0 Then

                        Exit Do
                        '
                    ElseIf iRet = 0 Then '   最後のSIZE_RECV_BUFFER未満を処理し忘れたからBreak Do
                        '   Failed TimeLimit
                        Exit Do

                    End If
                    '
                    If TimeLimit < Environment.TickCount - TimNow Then

                        ' Passing the limit drops everything received so far; L0 closes the handles.
                        GoTo L0

                    End If

                    ' With FlgDoe set, Application.DoEvents runs after every chunk, so the form
                    ' keeps repainting during a long download.
                    If FlgDoe = True Then

                        Application.DoEvents()

                    End If

                Loop
                '   読み込めた時だけファイルにデータを書き込む
                If 0 < RcvSiz Then
                    '   データの持ち過ぎは良くない
                    ReDim Preserve RcvDat(RcvSiz - 1)

                    If FileName <> "" Then

                        MyFil.WriteBinary(FileName, RcvDat)

                    End If

                Else

                    RcvDat = Nothing

                End If

                ' A zero-byte download returns Nothing and writes no file.
                If RcvSiz <= 0 Then

                    RcvDat = Nothing

                End If
                '   Output
                Download_ByDLL = RcvDat
                '
            End If

        End If

' L0 is reached by falling through after a normal read as well as by the error and time-limit
' jumps, so the handles are closed on every path, the URL handle first.
L0:
        If hURL <> 0 Then

            Call API.InternetCloseHandle(hURL)

        End If

        If hInternetSession <> 0 Then

            Call API.InternetCloseHandle(hInternetSession)

        End If

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '!   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '!   修正日時    2010/09/03  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function DownLoadTextWithoutUserAgent(Url As String, Enc As Text.Encoding, Optional TimeOut As Integer = 100000, Optional FileName As String = "", Optional ByRef ErrMes As String = "") As String

        ' Calls DownLoadText with Pr "Default", Ua "" and no cookie, so the proxy follows
        ' AssignProxy and no User-Agent header is sent.
        Return DownLoadText(Url, Enc, TimeOut, "Default", "", "", FileName, ErrMes)

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/03  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function DownLoadText(Url As String,
                                 Enc As Text.Encoding,
                                 Optional TimeOut As Integer = 100000, Optional Pr As String = "Default", Optional Ua As String = "Default", Optional Cookie As String = "", Optional FileName As String = "", Optional ByRef ErrMes As String = "") As String

        ' Fetches Url with HttpWebRequest and decodes the body with Enc, returning the text, or ""
        ' with ErrMes set on failure. An empty page also gives "", so callers tell the two cases
        ' apart by ErrMes. Cookie is a "name=value; name=value" list sent for the URL's scheme,
        ' host and port. Pr and Ua follow the ""/"Default"/literal convention of GetProxy and
        ' GetUserAgent.
        Dim ObjRq As System.Net.HttpWebRequest
        Dim ObjRs As System.Net.HttpWebResponse
        Dim ObjSr As IO.Stream
        Dim SrTxt As System.IO.StreamReader
        Dim Htm As String
        Dim i As Integer
        Dim tk() As String
        Dim iUri As Uri
        Dim ex As Exception
        Dim wex As System.Net.WebException

        ObjRq = CType(System.Net.HttpWebRequest.Create(Url), System.Net.HttpWebRequest)
        ObjRq.Timeout = TimeOut

        ' Each ;-separated piece is split on "=" and trimmed, so " sid = 42" becomes cookie sid
        ' with value 42. Every piece needs an "=", and a value that holds another "=" keeps only
        ' the text before it: "t=a=b" sends t=a.
        If Cookie <> "" Then

            ObjRq.CookieContainer = New System.Net.CookieContainer()
            tk = Split(Cookie, ";")

            For i = 0 To UBound(tk)

                Dim utk() As String = Split(tk(i), "=")
                iUri = New Uri(Url)
                ObjRq.CookieContainer.Add(New Uri(iUri.GetLeftPart(UriPartial.Authority)), New Net.Cookie(Trim(utk(0)), Trim(utk(1))))

            Next

        End If

        ' The resolved Pr is applied only when AssignProxy is non-empty. An exception from
        ' WebProxy, such as for an invalid address, is swallowed, and the default proxy stays in
        ' place.
        Pr = GetProxy(Pr)
        Try

            If AssignProxy <> "" Then

                ObjRq.Proxy = New System.Net.WebProxy(Pr)

            End If

        Catch
        End Try

        Ua = GetUserAgent(Ua)

        If Ua <> "" Then

            ObjRq.UserAgent = Ua

        End If

        ' GetResponse also throws on an HTTP error status, so those requests return "" with the
        ' status message in ErrMes.
        Try

            ObjRs = CType(ObjRq.GetResponse, System.Net.HttpWebResponse)

        Catch ex

            ErrMes = ex.Message
            Return ""

        End Try

        ObjSr = ObjRs.GetResponseStream
        ' This StreamReader constructor still honours a byte order mark, which overrides Enc when
        ' the body starts with one.
        SrTxt = New System.IO.StreamReader(ObjSr, Enc)

        Htm = ""
        ' The Finally closes the reader and the response even when the Catch returns early.
        Try

            Htm = SrTxt.ReadToEnd

        Catch wex

            ErrMes = wex.Message

            Return ""

        Finally

            SrTxt.Close()
            ObjRs.Close()

        End Try

        ' WriteAllText without an encoding writes UTF-8 without a byte order mark, whatever Enc
        ' was used for reading.
        If FileName <> "" Then System.IO.File.WriteAllText(FileName, Htm)
        '   Output
        DownLoadText = Htm

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/03/01  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Private Function GetUserAgent(Ua As String) As String

        ' Maps the Ua convention shared by the HttpWebRequest downloads: "" means send no header,
        ' "Default" means AssignUserAgent, and any other string is used as written.
        If Ua = "" Then

            GetUserAgent = ""

        ElseIf Ua = "Default" Then

            GetUserAgent = AssignUserAgent

        Else

            GetUserAgent = Ua

        End If

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/03/29  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Private Function GetProxy(Pr As String) As String

        ' Same convention for proxies: "" gives none, "Default" gives AssignProxy, and any other
        ' string is taken as a proxy address.
        If Pr = "" Then

            GetProxy = ""

        ElseIf Pr = "Default" Then

            GetProxy = AssignProxy

        Else

            GetProxy = Pr

        End If

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub PageNavigate(Obj As WebBrowser, Url As String)
        '   Declare
        '   Initialize
        If Url <> "" Then

            ' Navigate only starts an asynchronous load, so the control is hidden just while the
            ' call is made, not until the page has finished.
            Obj.Visible = False
            Obj.Navigate(Url)
            Obj.Visible = True

        End If
        '   Make
        '   Output
    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/02  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub Post(Obj As WebBrowser, Url As String, Pst As String, Hed As String)

        '   Declare
        Dim PostData As Byte()
        '   Initialize
        '   Make
        Hed += vbCrLf
        ' The body is encoded as code page 932, so Pst must already be form-encoded to match.
        PostData = System.Text.Encoding.GetEncoding(932).GetBytes(Pst)
        ' Supplying PostData makes Navigate send a POST with these bytes as the body, and the
        ' empty target name loads the reply into this control. Hed is the raw header block, such
        ' as "Content-Type: application/x-www-form-urlencoded", and gets a CRLF appended before
        ' use.
        Obj.Navigate(Url, "", PostData, Hed)
        '   Output
    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub WebBrowser_InitDefault(Obj As WebBrowser, FlgSilent As Boolean)

        '   Declare
        '   Initialize
        '   Make
        Obj.ScriptErrorsSuppressed = FlgSilent
        '   Output
    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function WebBrowser_Wait(cWeb As WebBrowser) As String
        '   Declare
        Dim Doc As HtmlDocument = Nothing
        '   Initialize
        While cWeb.IsBusy = True

            ' Waits until the control stops being busy, then until ReadyState is Complete, then
            ' until Document is available, pumping messages each time so the control can make
            ' progress. None of the three waits has a time limit. The body's inner HTML is
            ' returned.
            Application.DoEvents()

        End While

        ' The 1 ms Sleep keeps this stage from spinning the CPU at full speed.
        While cWeb.ReadyState <> WebBrowserReadyState.Complete

            Application.DoEvents()
            System.Threading.Thread.Sleep(1)

        End While

        While True

            Doc = cWeb.Document

            If Doc IsNot Nothing Then Exit While

            Application.DoEvents()

        End While
        '   Make
        '   Output

        WebBrowser_Wait = Doc.Body.InnerHtml
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/06  (Wed)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub WebBrowser_WaitShift(ByRef ObjIE As WebBrowser, Bef As String, Optional TimeOutLimit As Long = 1.0 * 1000)

        ' Returns once the control's URL differs from Bef or TimeOutLimit milliseconds have
        ' passed, with no sign of which one happened. The body runs at least once, even for a
        ' limit of 0. A control without a URL compares as an empty string, which counts as a
        ' change whenever Bef is non-empty.
        Dim iDat As Integer = System.Environment.TickCount

        Do

            If ObjIE.Url?.ToString <> Bef Then

                Exit Do

            End If

            MyCom.WaitTime(100, True, False)

        Loop While iDat + TimeOutLimit > System.Environment.TickCount

    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/12/27  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub WebBrowser_WaitURL(ByRef ObjIE As WebBrowser, Url As String, Optional TimeOutLimit As Long = 1.0 * 1000)

        Dim iDat As Integer = System.Environment.TickCount

        Do

            If ObjIE.Url.ToString Like Url Then Exit Do
            MyCom.WaitTime(100, True, True)

        Loop While iDat + TimeOutLimit > System.Environment.TickCount

    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/03/12  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub WebBrowser_WaitWord(ByRef ObjIE As Object, Wrd As String, Optional TimeOutLimit As Integer = 1.0 * 1000)

        ' Polls until the body's inner HTML contains Wrd or TimeOutLimit milliseconds pass. ObjIE
        ' is typed Object, so Document is read late-bound.
        Dim Doc As HtmlDocument
        Dim iDat As Integer = System.Environment.TickCount

        Do


            Doc = ObjIE.Document

            ' InStr returns a position, and any non-zero position counts as found. A document or
            ' body that is not ready yet simply counts as not found.
            If Doc IsNot Nothing AndAlso Doc.Body IsNot Nothing AndAlso InStr(Doc.Body.InnerHtml, Wrd) Then _
                Exit Do

            MyCom.WaitTime(100, True, True)

        Loop While iDat + TimeOutLimit > System.Environment.TickCount

    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function WebBrowser_GetLinks(Html As String,
                                           Optional WildCard As String = "*.*",
                                           Optional [Base] As String = "",
                                           Optional FlgLnk As EnumWebLinkAbstract = 0) As String()
        '   Declare
        Dim Htm As String
        ' Collects the anchor targets in Html: the href value of each anchor, or its whole
        ' attribute text when there is no href. It then rewrites and filters them as FlgLnk asks
        ' and keeps those that match the Like pattern WildCard, whose default "*.*" keeps only
        ' entries with a dot. Base is the prefix for relative links and chooses the scheme for
        ' "www" links. Returns Nothing when nothing is kept.
        Dim i As Integer
        Dim x As Integer
        Dim iDat As String() = Nothing
        Dim Dat As String() = Nothing
        Dim DatAbl As String() = Nothing
        Dim AblAll() As String      '   File
        Dim Idx() As Integer
        Dim j As Integer
        Dim FlgEnb As Boolean
        Dim InsWrd As String
        Dim Ins As String

        Dim TagTrm As String = ""
        Dim PosAnchor(1) As Integer
        '   Initialize
        Htm = Html
        Ins = [Base]

        i = 1
        '   Make    " href= ""を探す
        Dim PosHref As Integer
        Dim Dir As String
        ' Each pass finds the nearer of "<a " and "<A ". HtmlTagGet then moves i past that anchor
        ' and fills TagTrm with its attribute text.
        Do While i < Len(Htm)

            FlgEnb = True
            PosAnchor(0) = InStr(i, Htm, "<a ", vbBinaryCompare)
            PosAnchor(1) = InStr(i, Htm, "<A ", vbBinaryCompare)

            If PosAnchor(0) = 0 AndAlso PosAnchor(1) = 0 Then

                '   ?すべてのアンカーを取り出したらループから抜ける
                FlgEnb = False

            Else

                ' The lower-case match is taken when the upper-case one is missing or comes later;
                ' a position of 0 means not found.
                If PosAnchor(1) = 0 OrElse (PosAnchor(0) <> 0 AndAlso PosAnchor(0) < PosAnchor(1)) Then

                    i = PosAnchor(0)
                    InsWrd = HtmlTagGet(Htm, i, "a", TagTrm)

                Else

                    i = PosAnchor(1)
                    InsWrd = HtmlTagGet(Htm, i, "A", TagTrm)

                End If

                ' An anchor whose content comes back empty from HtmlTagGet ends the whole scan,
                ' just as running out of anchors does.
                If InsWrd = "" Then

                    FlgEnb = False

                Else
                    '?   アンカーあり
                    PosHref = MyCom.InString(1, TagTrm, "href="",HREF=""", 0, -1)

                    ' MyCom.InString searches for either spelling in the comma-separated list, and
                    ' any non-zero result counts as found.
                    If PosHref Then

                        InsWrd = MyStr.MidToken(1, TagTrm, "href=""", Chr(34))
                        ' (Chr(34);ダブルコーテーション)

                        If InsWrd = "" Then

                        Else

                            MyArr.AddStr(Dat, InsWrd)

                        End If

                    Else

                        ' Without an href, the full attribute text is kept, so <a name="top">
                        ' contributes name="top".
                        If TagTrm <> "" Then

                            MyArr.AddStr(Dat, TagTrm)

                        End If

                    End If

                End If

            End If

            If FlgEnb = False Then Exit Do

        Loop
        '
        If IsNothing(Dat) Then Return DatAbl

        For x = 0 To UBound(Dat)

            ' Encoded ampersands in query strings are restored first: "p?a=1&amp;b=2" becomes
            ' "p?a=1&b=2".
            Dim en As String = Replace(Dat(x), "&amp;", "&")

            If Left(en, 3) = "www" Then en = If(Left([Base], 5) = "http:", "http://", "https://") + en


            If (FlgLnk And EnumWebLinkAbstract.FULLPATH) = EnumWebLinkAbstract.FULLPATH AndAlso
               InStr(1, en, "//") = 0 Then

                If InStr(1, en, "../") = 0 Then

                    en = Ins + en

                Else

                    ' Each leading "../" applies Path.GetDirectoryName once and drops three
                    ' characters, and one more GetDirectoryName follows after the loop. When Base
                    ' ends with "/", the first call only strips that trailing slash, so "../x.htm"
                    ' under a Base ending in /a/b/ lands in the a directory.
                    Dir = Ins

                    Do While Left(en, 3) = "../"

                        Dir = IO.Path.GetDirectoryName(Dir)
                        en = Right(en, Len(en) - 3)

                    Loop

                    ' A "/" left at the front of the remainder is dropped, because a "/" is
                    ' inserted here between directory and file.
                    en = IO.Path.GetDirectoryName(Dir) & "/" & If(Left(en, 1) <> "/", en, Right(en, Len(en) - 1))

                End If

            End If

            ' WITHOUT_BOOKMARK cuts at the first "#": "p.htm#top" becomes "p.htm", and a bare
            ' "#top" becomes empty.
            If (FlgLnk And EnumWebLinkAbstract.WITHOUT_BOOKMARK) = EnumWebLinkAbstract.WITHOUT_BOOKMARK Then

                ' #を削る
                Dim Idx2 As Integer = InStr(1, en, "#")

                If 0 < Idx2 Then

                    en = Left(en, Idx2 - 1)

                End If

            End If

            ' ONLY_UNIQUE compares against entries already kept in iDat, so duplicates are judged
            ' after the rewriting above. With the flag off, the same link can appear many times.
            If (FlgLnk And EnumWebLinkAbstract.ONLY_UNIQUE) = EnumWebLinkAbstract.ONLY_UNIQUE AndAlso
               Not IsNothing(iDat) Then

                For j = 0 To UBound(iDat)

                    ' 既出である
                    If en = iDat(j) Then GoTo Continue_Label

                Next

            End If

            ' The wildcard is applied to the rewritten link, including its full path when FULLPATH
            ' is set.
            If en Like WildCard Then MyArr.AddStr(iDat, en)
Continue_Label:
        Next
        '   Output
        If IsNothing(iDat) Then

            Return DatAbl

        End If

        DatAbl = iDat

        ' SORT_NAME sorts through MySrt.Sort_String, in descending order when SORT_DOWN is also
        ' set.
        If (FlgLnk And EnumWebLinkAbstract.SORT_NAME) = EnumWebLinkAbstract.SORT_NAME Then

            DatAbl = MySrt.Sort_String(iDat, If(FlgLnk.HasFlag(EnumWebLinkAbstract.SORT_DOWN), SortOrder.Descending, SortOrder.Ascending))

        End If

        ' SORT_FILETYPE orders the links by extension, using the index order from
        ' MySrt.Get_SortString. It reads iDat, not DatAbl, so when both sort flags are set the
        ' name sort is discarded and only the extension order remains.
        If (FlgLnk And EnumWebLinkAbstract.SORT_FILETYPE) = EnumWebLinkAbstract.SORT_FILETYPE Then

            ReDim AblAll(UBound(iDat))

            For i = 0 To UBound(iDat)

                AblAll(i) = IO.Path.GetExtension(iDat(i))

            Next

            Idx = MySrt.Get_SortString(AblAll, If(FlgLnk.HasFlag(EnumWebLinkAbstract.SORT_DOWN), SortOrder.Descending, SortOrder.Ascending))
            ReDim DatAbl(UBound(iDat))

            For i = 0 To UBound(iDat)

                DatAbl(i) = iDat(Idx(i))

            Next

        End If

        Return DatAbl

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   注意事項
    '   WebBrowserで返ってくる最初のタグは<IMG>なので、SerTagの最初に"*"を必ずつけること；排除している
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/01/08  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function WebBrowser_GetItem(Obj As WebBrowser,
                                       Optional SerTag As String = "",
                                       Optional SerDef As String = "",
                                       Optional SerTyp As String = "") As Long
        ' Returns the index in Doc.All of the first element whose TagName matches the Like pattern
        ' SerTag. An empty SerTag gives the first element, and no match gives -1. Outside debug
        ' mode an error jumps to L0, and the function then returns 0.
        If Not MyCom.IsDbg Then On Error GoTo L0
        '   Declare
        Dim Doc As HtmlDocument = Obj.Document
        Dim Cnt As Integer
        Dim i As Integer
        '   Initialize
        Cnt = -1
        '   Make
        For i = 0 To Doc.All.Count - 1

            If SerTag = "" OrElse Doc.All(i).TagName Like SerTag Then

                Cnt = i
                Exit For

            End If

        Next i

        Return Cnt
        '   Output
L0:
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/17  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub WebBrowser_GetModeIE()
        '   Declare
        Dim Ver As String
        ' Reads the browser engine version, keeps its major part in ModeIE and builds a matching
        ' UserAgent string, with the Windows version in place of "###".
        Dim Ma1 As Integer, Mi1 As Integer, Bld As Integer
        Dim i As Integer
        '   Initialize
        Ver = WebBrowser_GetVersionIE()
        Ver = MyStr.GeToken(Ver, ".", 0)

        ' A missing or non-numeric version is treated as 8. Versions outside 6 to 11 also get the
        ' version 8 agent string below.
        If IsNumeric(Ver) = False Then Ver = "8"

        ModeIE = CType(Ver, Integer)

        Select Case ModeIE

            Case 6 : UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT ###)"
            Case 7 : UserAgent = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT ###)"
            Case 8 : UserAgent = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT ###)"
            Case 9 : UserAgent = "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT ###; Trident/5.0)"
            Case 10 : UserAgent = "Mozilla/5.0 (compatible; MSIE 10.0; Windows NT ###; Trident/6.0)"
            Case 11 : UserAgent = "Mozilla/5.0 (Windows NT ###; WOW64; Trident/7.0; rv:11.0) like Gecko"
            Case Else : UserAgent = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT ###)"

        End Select

        Bld = 0
        Call MySys.Windows_GetVersion(Ma1, Mi1, Bld, "")
        ' The "###" placeholder becomes major.minor: with Ma1 6 and Mi1 1, the agent reads
        ' "Windows NT 6.1".
        UserAgent = Replace(UserAgent, "###", CStr(Ma1) + "." + CStr(Mi1))

        For i = 0 To 1

            If i = 0 Then Call MyReg.Registry_GetKeyList(MyReg.HKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\User Agent\Post Platform")
            If i = 1 Then Call MyReg.Registry_GetKeyList(MyReg.HKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\5.0\User Agent\Post Platform")

        Next

    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/27  (Wed)
    '+-------------------------------------------------------------------------------------------------------
    Public Function WebBrowser_GetVersionIE() As String

        ' Reads svcVersion under the Internet Explorer key and, when that comes back empty, the
        ' Version value instead.
        Dim Sub_ As String = "Software\Microsoft\Internet Explorer"
        Dim Key As String

        Key = "svcVersion"
        WebBrowser_GetVersionIE = MyReg.RegistryGet_SZ(MyReg.HKEY_LOCAL_MACHINE, Sub_, Key, False)

        If WebBrowser_GetVersionIE = "" Then

            Key = "Version"
            WebBrowser_GetVersionIE = MyReg.RegistryGet_SZ(MyReg.HKEY_LOCAL_MACHINE, Sub_, Key, False)

        End If

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub SetDocumentModeForWebBrowserComponent(FlgWrt As Boolean, ByVal MaxBM As Integer, ByVal MaxDM As Integer, Optional ByRef ExeNam As String = "")
        '   Declare
        Dim SubKey As String
        ' Writes this executable's FEATURE_BROWSER_EMULATION and FEATURE_DOCUMENT_COMPATIBLE_MODE
        ' values under HKEY_CURRENT_USER, derived from ModeIE and capped by MaxBM and MaxDM. Run
        ' WebBrowser_GetModeIE first; while ModeIE is still 0, both values come from the caps
        ' alone. With FlgWrt False it only reads the current values into the ModeIE_* fields.
        ' ExeNam is ByRef and comes back holding the executable's file name when passed empty.
        Dim NewVal As Integer
        '   Initialize
        If ExeNam = "" Then ExeNam = MyFil.Name(Application.ExecutablePath)
        '   Make    Set the Browser Emulation. (FEATURE_BROWSER_EMULATION)
        SubKey = "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION"
        ' The subkey is created first, so the read and the write below have a key to work on.
        MyReg.Registry_MakeSubKey(MyReg.HKEY_CURRENT_USER, SubKey)   '   Check If the Parent Key is Exist
        ModeIE_BrowserEmulation = MyReg.RegistryGet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, False)

        Select Case ModeIE

            Case 7 : NewVal = 7000
            Case 8 : NewVal = 8000
            Case 9 : NewVal = 9000
            Case 10 : NewVal = 10000
            Case 11 : NewVal = 11000
            Case Else : NewVal = 1000 * MaxBM

        End Select

        ' The value is the version times 1000, capped at MaxBM times 1000: ModeIE 11 with MaxBM 10
        ' gives Min(10000, 11000) = 10000.
        NewVal = Math.Min(MaxBM * 1000, NewVal)

        ' The field keeps the value read above unless a write is requested and reports success.
        If FlgWrt = True AndAlso MyReg.RegistrySet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, NewVal, False) = True Then _
            ModeIE_BrowserEmulation = NewVal

        '   Set the Document Mode
        SubKey = "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_DOCUMENT_COMPATIBLE_MODE"
        MyReg.Registry_MakeSubKey(MyReg.HKEY_CURRENT_USER, SubKey)   '   Check If the Parent Key is Exist
        ModeIE_DocumentCompatibleMode = MyReg.RegistryGet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, False)

        Select Case ModeIE

            Case 7 : NewVal = 70000
            Case 8 : NewVal = 80000
            Case 9 : NewVal = 90000
            Case 10 : NewVal = 100000
            Case 11 : NewVal = 110000
            Case Else : NewVal = 10000 * MaxDM

        End Select

        ' Here the factor is 10000: ModeIE 9 with MaxDM 11 gives Min(110000, 90000) = 90000.
        NewVal = Math.Min(MaxDM * 10000, NewVal)

        If FlgWrt = True AndAlso MyReg.RegistrySet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, NewVal, False) = True Then _
            ModeIE_DocumentCompatibleMode = NewVal

    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub SetMaxConnectionsForWebBrowserComponent(FlgWrt As Boolean, ByVal NewMax As Integer,
        Optional ByRef ExeNam As String = "")
        '   Declare
        Dim SubKey As String
        '   Initialize
        If ExeNam = "" Then ExeNam = MyFil.Name(Application.ExecutablePath)
        '   Make
        SubKey = "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_MAXCONNECTIONSPERSERVER"
        ' The connection limits follow the same pattern: the first key's current value is read
        ' into ModeIE_MaxConnections and replaced by NewMax only after a successful write.
        MyReg.Registry_MakeSubKey(MyReg.HKEY_CURRENT_USER, SubKey)   '   Check If the Parent Key is Exist

        ModeIE_MaxConnections = MyReg.RegistryGet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, False)

        If FlgWrt = True AndAlso MyReg.RegistrySet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, NewMax, False) = True Then _
            ModeIE_MaxConnections = NewMax

        ' The second key gets the same NewMax, but its old value is not read and the write result
        ' is not checked.
        SubKey = "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_MAXCONNECTIONSPER1_0SERVER"
        MyReg.Registry_MakeSubKey(MyReg.HKEY_CURRENT_USER, SubKey)   '   Check If the Parent Key is Exist
        If FlgWrt = True Then MyReg.RegistrySet_DWORD(MyReg.HKEY_CURRENT_USER, SubKey, ExeNam, NewMax, False)
        '   Output
    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/06/17  (Thu)
    '+-------------------------------------------------------------------------------------------------------
    Private AutoInputSiteUrl() As String
    ''' <summary>
    ''' These three arrays run in parallel: entry i pairs a URL Like pattern with an element name or
    ''' attribute list and the text to put there. AutoComplete_Load appends to them and
    ''' AutoComplete_Input reads them. Nothing clears them, so loading a file twice repeats its
    ''' entries.
    ''' </summary>
    Private AutoInputElementName() As String
    Private AutoInputText() As String
    ''' <summary>
    ''' A quoted URL line must also contain a ":" somewhere, or the first test skips it, so a
    ''' pattern such as "*login*" is ignored. Entries read before any quoted line get an empty
    ''' pattern, which matches only an empty URL.
    ''' </summary>
    Public Sub AutoComplete_Load(FileName As String)
        '   Declare
        Dim StmTxt As IO.StreamReader
        Dim Url As String = ""
        Dim Vl() As String
        Dim Itm As String
        '   Initialize
        '   Make
        If Not IO.File.Exists(FileName) Then Exit Sub

        StmTxt = New IO.StreamReader(FileName)

        Do

            Itm = StmTxt.ReadLine

            ' ReadLine returns Nothing only at the end of the file; a blank line is "" and falls
            ' into the no-colon skip.
            If IsNothing(Itm) Then Exit Do

            ' Lines starting with "//" are comments, and lines without ":" (blank ones too) are
            ' skipped. A line starting with a double quote sets the URL pattern for the lines
            ' after it.
            If Itm Like "//*" OrElse InStr(Itm, ":") = 0 Then
            ElseIf Left(Itm, 1) = Chr(34) Then

                Url = MyStr.StrExcludeDblQuart(Itm)

            Else

                ' Everything after the first ":" is the text, so "time:10:30" stores "10:30".
                Vl = Split(Itm, ":", 2)
                ' For example, after the quoted line "*://site/login*", the line "user:abc" stores
                ' that pattern, element "user" and text "abc".
                MyArr.AddStr(AutoInputSiteUrl, Url)
                MyArr.AddStr(AutoInputElementName, Vl(0))
                MyArr.AddStr(AutoInputText, Vl(1))

            End If

        Loop

        StmTxt.Close()
        '   Output
    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/06/17  (Thu)
    '+-------------------------------------------------------------------------------------------------------
    Public Sub AutoComplete_Input(ObjWeb As WebBrowser)
        '   Declare
        Dim ObjDoc As HtmlDocument = ObjWeb.Document
        ' Fills every entry whose pattern matches the control's current URL. A name without a
        ' comma is looked up with Doc.All(name), which finds an element by name or id. A comma
        ' list such as "tagname,input,type,text" goes to GetElementByAttributesWait, which can
        ' wait up to 1000 ms per entry.
        Dim ObjEle As HtmlElement
        Dim i As Integer
        '   Initialize
        '   Make
        If IsNothing(AutoInputSiteUrl) Then Exit Sub

        ' The whole pass over all entries runs twice.
        For j As Integer = 0 To 1

            For i = 0 To UBound(AutoInputSiteUrl)

                If ObjWeb.Url.ToString Like AutoInputSiteUrl(i) Then

                    If Split(AutoInputElementName(i), ",").Length < 2 Then

                        ObjEle = ObjDoc.All(AutoInputElementName(i))

                    Else

                        ObjEle = GetElementByAttributesWait(ObjDoc, AutoInputElementName(i), 1000)

                    End If

                    If ObjEle IsNot Nothing Then

                        ObjEle.SetAttribute("Value", AutoInputText(i))
                        ObjEle.InnerText = AutoInputText(i)

                    End If

                    ObjEle = Nothing

                End If

            Next

        Next
        '   Output
    End Sub

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByNameWait(ByRef ObjDoc As HtmlDocument,
                                         Nam As String,
                                         ByVal Idx As Integer,
                                         Optional ByVal Limit As Integer = 1.0 * 1000) As HtmlElement
        '   Declare
        Dim Ele As HtmlElement
        ' Polls GetElementByName until it returns an element, or until more than Limit
        ' milliseconds have passed since the first try, and then returns Nothing. Between tries it
        ' waits through MyCom.WaitTime(100, True, False). The other *Wait lookups below use the
        ' same loop.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            Ele = MyWeb.GetElementByName(ObjDoc, Nam, Idx)
            If Ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output
        GetElementByNameWait = Ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/13  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByName(ByRef ObjDoc As HtmlDocument, Nam As String, ByVal Idx As Integer) As HtmlElement
        '   Declare
        '   Initialize
        '   Make
        If ObjDoc.All.GetElementsByName(Nam).Count <= 0 Then Return Nothing
        ' Idx is zero-based among the elements named Nam; the count test above turns a missing
        ' name into Nothing.
        Return ObjDoc.All.GetElementsByName(Nam)(Idx)
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2013/07/04  (Thu)
    '+-------------------------------------------------------------------------------------------------------
    Public Function MyWeb_GetElementByNameValue(ByRef ObjDoc As HtmlDocument,
                                                ByVal Nam As String,
                                                Vl As String) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Returns the first element named Nam whose Value attribute equals Vl exactly, or Nothing.
        ' The element at index 0 is checked first as a quick test that the name exists at all.
        Dim i As Integer
        '   Initialize
        ele = ObjDoc.All.GetElementsByName(Nam)(0)
        '   Make
        If ele Is Nothing Then Return Nothing

        For i = 0 To ObjDoc.All.GetElementsByName(Nam).Count - 1

            ele = ObjDoc.All.GetElementsByName(Nam)(i)

            If ele IsNot Nothing AndAlso ele.GetAttribute("Value") = Vl Then Return ele

        Next

        Return Nothing
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/06  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByID(ByRef ObjDoc As HtmlDocument, ID As String) As HtmlElement
        '   Declare
        '   Initialize
        If ObjDoc.GetElementById(ID) Is Nothing Then Return Nothing
        ' GetElementById gives Nothing for an unknown id, and that Nothing is returned as it is.
        Dim ele As HtmlElement = ObjDoc.GetElementById(ID)

        If ele IsNot Nothing Then Return ele

        '   Make
        Return Nothing
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/12/16  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByIDWait(ByRef ObjDoc As HtmlDocument, ID As String, Optional Limit As Integer = 1.0 * 1000) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Same polling as GetElementByNameWait, wrapped around GetElementByID.
        Dim Dat As Integer

        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            ele = GetElementByID(ObjDoc, ID)
            If ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output

        Return ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/06  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByNameID(ByRef ObjDoc As HtmlDocument, Nam As String, ID As String) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Among the elements named Nam, returns the first whose Id matches the Like pattern ID,
        ' such as "item*".
        Dim i As Integer
        '   Initialize
        '   Make
        For i = 0 To ObjDoc.All.GetElementsByName(Nam).Count - 1

            ele = ObjDoc.All.GetElementsByName(Nam)(i)
            If ele.Id Like ID Then Return ele

        Next
        '   Output
        Return Nothing
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByClassWait(ByRef ObjDoc As HtmlDocument, Cls As String, Optional Limit As Integer = 1.0 * 1000) As HtmlElement

        ' Searches for the class through the "className" attribute name, with
        ' GetElementByAttributeWait's polling and Limit.
        GetElementByClassWait = GetElementByAttributeWait(ObjDoc, "className", Cls, Limit)

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByClass(ByRef ObjDoc As HtmlDocument, Cls As String) As HtmlElement

        ' Builds the "className,pattern" pair for GetElementByAttributes, so Cls may carry Like
        ' wildcards and is matched regardless of case.
        GetElementByClass = GetElementByAttributes(ObjDoc, "className," + Cls)

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByAttributeWait(ByRef ObjDoc As HtmlDocument,
                                              Atr As String,
                                              Vl As String,
                                              Optional Limit As Integer = 1.0 * 1000) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Joins Atr and Vl into the "attribute,pattern" form that GetElementByAttributes expects,
        ' and polls until a match is found or Limit milliseconds pass. A comma inside Vl starts
        ' another pair.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            ele = GetElementByAttributes(ObjDoc, Atr + "," + Vl)
            If ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output

        Return ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByAttributesWait(ByRef ObjDoc As HtmlDocument, ByRef Param As String,
Optional Limit As Integer = 1.0 * 1000) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Polls GetElementByAttributes with a ready-made pair list until a match is found or Limit
        ' milliseconds pass. Param is ByRef but is not changed here.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            ele = GetElementByAttributes(ObjDoc, Param)
            If ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output

        Return ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/13  (Wed)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByAttributes(ByRef ObjDoc As HtmlDocument, Param As String) As HtmlElement
        '   Declare
        Dim Vl() As String
        ' Returns the first element, in Doc.All order, that meets every pair of Param, a comma
        ' list "name,pattern,name,pattern" such as "tagname,input,type,submit". The whole list is
        ' lowered first, so it matches lowered tag names and attribute values regardless of case.
        ' Param needs an even number of parts. Returns Nothing when no element meets all pairs.
        Dim enm As IEnumerator
        Dim ele As HtmlElement
        Dim Bln As Boolean
        Dim i As Integer
        '   Initialize
        Vl = Split(Param.ToLower, ",")
        '   Make
        enm = ObjDoc.All.GetEnumerator

        Do While enm.MoveNext = True

            ele = enm.Current
            Bln = True

            ' i steps over the names at even positions, and i + 1 holds the pattern that goes with
            ' each one.
            For i = 0 To UBound(Vl) Step 2

                If i = 1 Then Stop

                Select Case Vl(i)

                    ' tagname compares the lowered TagName with the Like pattern, so "in*" matches
                    ' INPUT.
                    Case "tagname"

                        If ele.TagName Is Nothing Then Bln = False : Exit For

                        If ele.TagName = "select" Then Stop

                        If LCase(ele.TagName) Like Vl(i + 1) Then Continue For
                        Bln = False : Exit For

                    ' innertext is compared as it stands, without lowering, against the lowered
                    ' pattern; an element without text fails.
                    Case "innertext"

                        If ele.InnerText Is Nothing Then Bln = False : Exit For
                        If ele.InnerText Like Vl(i + 1) Then Continue For
                        Bln = False : Exit For

                    ' Any other name is read through GetAttributeEx, which lowers the value and
                    ' falls back to the element's outer HTML for object-valued attributes.
                    Case Else

                        If ele.GetAttribute(Vl(i)) IsNot Nothing Then
                            If Not (GetAttributeEx(ele, Vl(i)) Like Vl(i + 1)) Then Bln = False : Exit For

                        Else

                            Bln = False

                        End If

                End Select

            Next

            If Bln Then Return ele

        Loop

        Return Nothing
        '   Output

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2016/12/14  (Wed)
    '+-------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' オリジナルgetAttributeで取得できない属性値
    ''' </summary>
    ''' <param name="Elm"></param>
    ''' <param name="Param"></param>
    ''' <returns></returns>
    Public Function GetAttributeEx(Elm As HtmlElement, Param As String) As String
        '   2016/12/14  (Wed)  Rewrite for a trouble case.
        Param = Param.ToLower
        ' Reads attribute Param in lower case. When GetAttribute yields an object instead of text,
        ' its string form is "System.__ComObject". The value is then taken as the text that
        ' MyStr.MidToken cuts from the lowered outer HTML between Param=" and the next double
        ' quote, such as "color: red" from style="color: red".
        Dim Vle As String = Elm.GetAttribute(Param).ToLower
        If Vle = "system.__comobject" Then
            Return MyStr.MidToken(1, Elm.OuterHtml.ToLower, Param + "=""", Chr(34))
        Else
            Return Vle
        End If

        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/31  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByTagAltWait(ByRef ObjDoc As HtmlDocument, Tag As String, Alt As String, Optional Limit As Integer = 1000) As HtmlElement
        '   Declare
        Dim Ele As HtmlElement
        ' Polls GetElementByTagAlt until a match is found or Limit milliseconds pass.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            Ele = GetElementByTagAlt(ObjDoc, Tag, Alt)

            If Ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output

        Return Ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/12  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByTagAlt(ByRef ObjDoc As HtmlDocument, Tag As String, Alt As String) As HtmlElement

        ' Tag must equal TagName exactly, case included, and Alt must equal the alt attribute
        ' exactly; the first such element in Doc.All order is returned.
        For Each ele As HtmlElement In ObjDoc.All

            If ele.TagName = Tag Then

                If ele.GetAttribute("Alt") = Alt Then

                    Return ele

                End If

            End If

        Next

        Return Nothing

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/28  (Thu)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByTagType(ByRef ObjDoc As HtmlDocument, ByVal Tag As String, ByVal Typ As String) As HtmlElement

        ' Both TagName and the type attribute are upper-cased before comparing, so Tag and Typ
        ' must be passed in upper case, such as "INPUT" and "SUBMIT".
        For Each ele As HtmlElement In ObjDoc.All

            If StrConv(ele.TagName, VbStrConv.Uppercase) = Tag Then

                If StrConv(ele.GetAttribute("type"), VbStrConv.Uppercase) = Typ Then

                    Return ele

                End If

            End If

        Next

        Return Nothing

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/07  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetInputElementByValWait(ByRef ObjDoc As HtmlDocument, Vle As String, Optional Limit As Integer = 1.0 * 1000) As HtmlElement
        '   Declare
        Dim Ele As HtmlElement
        ' Polls GetInputElementByVal until a match is found or Limit milliseconds pass.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            Ele = GetInputElementByVal(ObjDoc, Vle)

            If Ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output
        Return Ele

    End Function


    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/07  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetInputElementByVal(ByRef ObjDoc As HtmlDocument, Vle As String) As HtmlElement

        ' Only INPUT elements, in any case, are tested. Vle is a Like pattern on their Value
        ' attribute, so "OK*" matches both "OK" and "OK!".
        For Each Ele As HtmlElement In ObjDoc.All

            If StrConv(Ele.TagName, VbStrConv.Uppercase) = "INPUT" Then

                If Ele.GetAttribute("Value") Like Vle Then

                    Return Ele

                End If

            End If

        Next

        Return Nothing

    End Function


    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2014/07/25  (Fri)
    '+-------------------------------------------------------------------------------------------------------

    Public Function GetInputElementByTabIndex(ByRef ObjDoc As HtmlDocument, ByVal Idx As Integer) As HtmlElement

        ' Returns the first INPUT element whose TabIndex equals Idx exactly.
        For Each Ele As HtmlElement In ObjDoc.All

            If StrConv(Ele.TagName, VbStrConv.Uppercase) = "INPUT" Then

                If Ele.TabIndex = Idx Then

                    Return Ele

                End If

            End If

        Next

        Return Nothing

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/07  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetInputElementByTitleWait(ByRef ObjDoc As HtmlDocument, Tit As String, Optional Limit As Integer = 1.0 * 1000) As HtmlElement
        '   Declare
        Dim Ele As HtmlElement
        ' Polls GetInputElementByTitle until a match is found or Limit milliseconds pass.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            Ele = GetInputElementByTitle(ObjDoc, Tit)

            If Ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output
        Return Ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/07  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetInputElementByTitle(ByRef ObjDoc As HtmlDocument, Tit As String) As HtmlElement

        ' Works like GetInputElementByVal, but tests the Like pattern Tit against the title
        ' attribute.
        For Each Ele As HtmlElement In ObjDoc.All

            If StrConv(Ele.TagName, VbStrConv.Uppercase) = "INPUT" Then

                If Ele.GetAttribute("Title") Like Tit Then

                    Return Ele

                End If

            End If

        Next

        Return Nothing

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/29  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByTagSrcWait(ByRef ObjDoc As HtmlDocument, Src As String, Optional Limit As Integer = 1000) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Polls GetElementByTagSrc until a match is found or Limit milliseconds pass.
        Dim Dat As Integer
        '   Initialize
        Dat = System.Environment.TickCount
        '   Make
        Do

            ele = GetElementByTagSrc(ObjDoc, Src)

            If ele IsNot Nothing Then Exit Do

            If Limit < Environment.TickCount - Dat Then

                Return Nothing

            End If

            MyCom.WaitTime(100, True, False)

        Loop
        '   Output

        GetElementByTagSrcWait = ele

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/13  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByTagSrc(ByRef ObjDoc As HtmlDocument, Src As String) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        '   Initialize
        '   Make
        For Each ele In ObjDoc.All

            ' Every element is tested, not only images, so the pattern should be specific enough
            ' to skip elements without a src.
            If ele.GetAttribute("Src") Like Src Then Return ele

        Next

        Return Nothing
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetElementByTagIndex(ByRef ObjDoc As HtmlDocument, Tag As String, Idx As Integer) As HtmlElement
        '   Declare
        Dim ele As HtmlElement
        ' Returns the element at zero-based position Idx among those whose TagName equals Tag
        ' exactly: Idx 2 returns the third match.
        Dim Cnt As Integer
        '   Initialize
        Cnt = 0
        '   Make
        For Each ele In ObjDoc.All

            If ele.TagName = Tag Then

                If Cnt = Idx Then

                    Return ele

                Else

                    Cnt += 1

                End If

            End If

        Next
        '   No Error
        Return Nothing
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2013/03/04  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Check_CharSet(Htm As String) As String

        '   Declare
        Dim i As Integer, Wrd As String, Key As Integer
        '   Initialize
        Htm = StrConv(Htm, VbStrConv.Lowercase)
        ' Only the lowered text before "</head>" is searched, so a charset declared in the body is
        ' ignored.
        Htm = MyStr.MidToken(1, Htm, "", "</head>")
        i = MyCom.InString(1, Htm, "charset=, encoding = ", Key, -1)
        ' When neither "charset=" nor "encoding = " appears before the head end, the result is "".
        If i <= 0 Then Return ""
        i += Key
        ' The rest of the declaration up to the next ">" is upper-cased, passed through
        ' MyStr.Banishies with the quote and slash list, and trimmed. The result is returned in
        ' upper case.
        Wrd = StrConv(MyStr.MidToken(i, Htm, "", ">"), VbStrConv.Uppercase)
        Wrd = MyStr.Get_Trim(MyStr.Banishies(Wrd, """,/", ","))
        If Wrd <> "" Then Return Wrd
        Return ""
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/01/13  (Wed)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetSource(ByRef ObjIE As ExControl.ExWebBrowser) As String
        '   Declare
        Dim bDat() As Byte
        '   Initialize
        '   Make
        ReDim bDat(ObjIE.DocumentStream.Length - 1)
        ' Reads the whole DocumentStream into a byte array sized to its length and decodes it with
        ' the encoding the loaded document reports. The text is therefore the source as received,
        ' not the parsed DOM.
        ObjIE.DocumentStream.Read(bDat, 0, ObjIE.DocumentStream.Length)

        Return System.Text.Encoding.GetEncoding(ObjIE.Document.Encoding).GetString(bDat)
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Convert_HTMLSpecialChar(Txt As String) As String
        '   Declare
        '   Initialize
        '   Make
        Txt = Replace(Txt, "&quot;", Chr(34))
        ' For example, "a&nbsp;&lt;b&gt;" becomes "a <b>".
        Txt = Replace(Txt, "&lt;", "<")
        Txt = Replace(Txt, "&gt;", ">")
        Txt = Replace(Txt, "&nbsp;", " ")
        Txt = Replace(Txt, "&#39;", "'")
        Txt = Replace(Txt, "&copy;", "(C)")
        Txt = Replace(Txt, "&lrm;", "")
        Txt = Replace(Txt, "&times;", "×")
        ' "&amp;" is decoded last, so "&amp;lt;" ends as "&lt;" and not as "<".
        Txt = Replace(Txt, "&amp;", "&")
        ' The last step maps the wave dash to the fullwidth tilde.
        Txt = Replace(Txt, "〜", "～")
        '   Output
        Return Txt
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2009/09/05  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Convert_HTMLSpecialCharFromNormal(Txt As String) As String
        '   Declare
        '   Initialize
        '   Make
        ' "&" is escaped first, so the entities that the other replacements produce are not
        ' escaped again.
        Txt = Replace(Txt, "&", "&amp;")
        Txt = Replace(Txt, Chr(34), "&quot;")
        Txt = Replace(Txt, "<", "&lt;")
        Txt = Replace(Txt, ">", "&gt;")
        ' Every space becomes &nbsp;, so "a b" turns into "a&nbsp;b", and "(C)" becomes &copy;,
        ' the reverse of Convert_HTMLSpecialChar.
        Txt = Replace(Txt, " ", "&nbsp;")
        Txt = Replace(Txt, "'", "&#39;")
        Txt = Replace(Txt, "(C)", "&copy;")
        Txt = Replace(Txt, "×", "&times;")
        '   Output
        Return Txt
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2010/09/04  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Decode_HTMLSpecialText(Txt As String) As String
        '   Initialize
        Dim i As Integer
        ' Replaces each numeric character reference with its character. i stays 1, so each search
        ' starts from the beginning; the loop still ends, because Replace removes every copy of
        ' the entity just decoded.
        i = 1
        '   Make
        Do

            Dim j As Integer = InStr(i, Txt, "&#")
            If j = 0 Then Exit Do
            Dim k As String = MyStr.MidToken(j, Txt, "&#", ";")
            k = MyStr.Banishies(k, "&#,;", ",")
            Dim Code As Integer

            ' "&#x41;" and "&#65;" both give "A". An uppercase "X" is read as decimal and
            ' throws.
            If Left(k, 1) = "x" Then

                Code = CInt("&H" & Replace(k, "x", ""))

            Else

                ' ChrW accepts codes only up to 65535, so a reference above that range throws
                ' instead of decoding.
                Code = CInt(k)

            End If

            ' Trim removes a decoded space, so "&#32;" disappears instead of becoming " ".
            Txt = Replace(Txt, "&#" & k & ";", Trim(ChrW(Code)))

        Loop
        '
        Return Txt
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/07/18  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Encode_HTMLSpecialText(ByRef Txt As String) As String
        '   Declare
        Dim Wrd As String = "", i As Integer
        '   Initialize
        '   Make
        For i = 1 To Len(Txt)

            ' Every character, ASCII included, is escaped: "Ab" becomes "&#x41;&#x62;". A
            ' surrogate pair becomes two entities. Txt is not changed.
            Wrd = Wrd & "&#x" & Hex(AscW(Mid(Txt, i, 1))) & ";"

        Next
        '   Output
        Return Wrd
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/01/14  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function Decode_FromBase64_ToPNG(Txt As String, FileName As String) As Boolean

        '   Declare
        Dim Dat() As Byte, i As Integer
        '   Initialize
        Dat = System.Convert.FromBase64String(Txt)
        ' FromBase64String throws on text that is not valid Base64, and a result of one byte or
        ' less returns False.
        If IsNothing(Dat) OrElse UBound(Dat) <= 0 Then Return False
        '   Make
        Dim idx As Integer = -1

        ' Finds the first occurrence of the four marker bytes; the search stops early enough that
        ' at least five bytes must remain from the marker's start.
        For i = 0 To UBound(Dat) - 4

            If Dat(i) = CByte(&H89) AndAlso
                Dat(i + 1) = CByte(&H50) AndAlso
                Dat(i + 2) = CByte(&H4E) AndAlso
                Dat(i + 3) = CByte(&H47) Then

                idx = i : Exit For

            End If

        Next

        If idx < 0 Then Return False

        ' Bytes before the marker are deleted from the highest index down, so each deletion leaves
        ' the lower indexes still to delete unchanged. With the marker at 3, bytes 2, 1 and 0 are
        ' removed and the marker ends up at position 0.
        For i = idx - 1 To 0 Step -1

            MyArr.DelByte(Dat, i)    '   ＢＡＳＥ６４ごときバイト列が冒頭に紛れ込む

        Next

        ' The trimmed bytes are written as they are and True is returned; without a marker the
        ' result is False and no file is written.
        MyFil.WriteBinary(FileName, Dat)
        Return True
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/03/08  (Tue)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetChart(Htm As String,
                             Ofst As Integer,
                             Optional ByRef FlgTcs As Boolean = False,
                             Optional ByRef FlgHed As Boolean = False,
                             Optional ByRef FlgRdy As Boolean = False,
                             Optional Dlm As String = vbTab) As String(,)
        '   Declare
        Dim iRet(,) As String
        ' Parses one HTML table into a grid indexed (column, row). Unless FlgRdy is set, the table
        ' is cut from Htm at Ofst with HtmlTagGet; with FlgRdy, Htm is already the table's inner
        ' text. Each row's cells go through MyStr.StrExcludeEnclose, are joined with Dlm and later
        ' split again, so a cell containing Dlm spills into the next column. FlgHed also takes th
        ' cells.
        Dim CelStr As String
        Dim TblSrc As String
        Dim TblLin() As String
        Dim TblLin2 As String
        Dim i As Integer, j As Integer
        Dim CerCnt As Integer
        Dim TblCel() As String
        Dim TblTag As String
        Dim TrTag As String
        Dim TdTag As String
        Dim ThTag As String
        '   Initialize
        If FlgTcs = False Then

            ' HtmlTagGet matches opening tag names case-sensitively, which is why FlgTcs chooses
            ' between the lower- and upper-case names.
            TblTag = "table"
            TrTag = "tr"
            TdTag = "td"
            ThTag = "th"

        Else

            TblTag = "TABLE"
            TrTag = "TR"
            TdTag = "TD"
            ThTag = "TH"

        End If

        '?   Get "<TABLE >"
        If FlgRdy = False Then

            TblSrc = HtmlTagGet(Htm, Ofst, TblTag)

        Else

            TblSrc = Htm

        End If

        ' When no table is found, the result is Nothing.
        If TblSrc = "" Then Return Nothing
        '?   Get "<TR...</TR>"
        Ofst = 1

        ' Ofst is reused here as the row cursor inside the table text; HtmlTagGet advances it past
        ' each row.
        Do

            TblLin2 = HtmlTagGet(TblSrc, Ofst, TrTag)
            If TblLin2 = "" Then Exit Do
            MyArr.AddStr(TblLin, "")
            i = 1

            '?   Get "<TD ...</TD>/<TH ...</TH>"
            Dim crStr() As String = Nothing

            Do

                ' HtmlTagGets returns whichever of td and th opens first from i, so header and
                ' data cells keep their document order.
                If FlgHed = True Then

                    CelStr = HtmlTagGets(TblLin2, i, TdTag & "," & ThTag)

                Else

                    CelStr = HtmlTagGet(TblLin2, i, TdTag)

                End If

                ' HtmlTagGet sets the cursor to 0 once no further "<" exists, which ends the row.
                If i = 0 Then
                    Exit Do
                Else
                    CelStr = MyStr.StrExcludeEnclose(CelStr, "<", ">", -1, 1)
                    MyArr.AddStr(crStr, CelStr)

                End If

            Loop
            ' The row's cells are joined with Dlm and stored as one string, in the slot added for
            ' this row above.
            TblLin(UBound(TblLin)) = Join(crStr, Dlm)

        Loop
        '   TD数の最大値を計算
        For i = 0 To UBound(TblLin)

            ' The column count is the largest number of delimiters in any row plus one. Rows of
            ' two and three cells give 3 columns, and the shorter row leaves its last slot
            ' Nothing.
            CerCnt = Math.Max(CerCnt, MyStr.Get_StrCnt(TblLin(i), Dlm) + 1)

        Next

        ReDim Preserve iRet(CerCnt - 1, UBound(TblLin))

        For i = 0 To UBound(TblLin)

            TblCel = Split(TblLin(i), Dlm)

            For j = 0 To UBound(TblCel)

                ' Each cell goes through MyStr.StrExcludeDblQuart before it is stored; iRet(j, i)
                ' is column j of row i.
                iRet(j, i) = MyStr.StrExcludeDblQuart(TblCel(j))

            Next

        Next

        Return iRet
        '   Output

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/04/29  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function HtmlTagGet(Txt As String, ByRef Ofst As Integer, Tag As String, Optional ByRef Pull As String = "") As String
        '   Declare
        Dim i As Integer, j As Integer
        ' Returns the inner text of the first Tag element at or after Ofst, and sets Pull to the
        ' text after the tag name inside the opening tag. Closing tags are not checked by name:
        ' every later tag except br, im, col and ones starting with "!" adds one level, every
        ' closing tag removes one, and the text ends where the level reaches 0. With no "<" left
        ' while searching for the opening tag, the result is "" and Ofst becomes 0.
        Dim Key As String
        Dim KeyVal As Integer, KeySak As Integer, KeyEnd As Integer
        '   Initialize
        '   Make
        Do

            KeyVal = InStr(Ofst, Txt, "<")

            If KeyVal = 0 Then

                Ofst = 0

                Return ""

            End If

            ' Key is the text between this "<" and the next ">", with line feeds turned into
            ' spaces, so a tag split across lines still yields its name and attributes.
            Key = Replace(MyStr.Get_StrEnclose(Txt, "<", ">", 0, KeyVal), vbLf, " ")

            If Left(Key, 1) = "/" Then GoTo L120

            ' The first space-separated word must equal Tag, so a search for "td" skips both
            ' "<tdx>" and "<TD>".
            If MyStr.GeToken(Key, " ", 0) = Tag Then

                Tag = MyStr.GeToken(Key, " ", 0)
                Pull = Trim(Right(Key, Len(Key) - Len(Tag)))
                ' KeyEnd is the first character after ">". For "<td a>x</td>" starting at position
                ' 1, Key "td a" has length 4 and KeyEnd is 1 + 4 + 2 = 7, the "x".
                KeyEnd = KeyVal + Len(Key) + 2
                Ofst = KeyEnd
                Key = "/" & Tag
                i = 1
                Exit Do

            End If

L120:
            Ofst = KeyVal + 1

        Loop

        ' From here on only the depth is tracked, starting at 1 for the opening tag. Running out
        ' of "<" before the depth reaches 0 returns "" but leaves Ofst where it was.
        Do

            KeySak = InStr(Ofst, Txt, "<")

            If KeySak = 0 Then

                Return ""

            End If

            Key = ""

            ' The tag name is read up to ">", a space, "-" or the end of the text and is then
            ' lowered: "<!--" gives "!" and "</TD>" gives "/td".
            j = KeySak + 1
            Do

                Select Case Mid(Txt, j, 1)

                    Case ">" : Exit Do
                    Case " " : Exit Do
                    Case "-" : Exit Do
                    Case "" : Exit Do

                    Case Else : Key = Key & Mid(Txt, j, 1)

                End Select

                j += 1

            Loop

            Key = StrConv(Key, VbStrConv.Lowercase)

            ' These names never change the depth: line breaks, col and comments have no closing
            ' tag.
            If Key <> "br" AndAlso
               Key <> "im" AndAlso
               Key <> "!" AndAlso
               Key <> "col" Then

                If Left(Key, 1) = "/" Then
                    '   </table>
                    i = i - 1

                Else
                    '   <table>
                    i = i + 1

                End If

                If i = 0 Then

                    ' The content runs from KeyEnd up to the "<" of the closing tag. Ofst then
                    ' points just after the last tag scanned before it, so the next call meets
                    ' this closing tag first and skips it.
                    Return Mid(Txt, KeyEnd, KeySak - KeyEnd)

                End If

            End If

            Ofst = KeySak + 1

        Loop
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/04/29  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function HtmlTagGets(ByRef Txt As String, ByRef Ofst As Integer, ByRef Tag As String, Optional ByRef Pull As String = "") As String

        '   Declare
        ' Tag is a comma-separated list. Each name is searched with HtmlTagGet from the same
        ' starting Ofst.
        Dim Dat() As String
        ' Runs HtmlTagGet once for each comma-separated tag name, each from the same Ofst, and
        ' keeps the result whose cursor ended smallest, which is the element that opens first. For
        ' "<th>a</th><td>b</td>" from 1, th leaves the cursor at 5 and td at 15, so "a" is
        ' returned.
        Dim Ofs() As Integer
        Dim Pll() As String
        Dim MinOfs As Integer = -1
        Dim l As Integer
        Dim i As Integer
        Dim Tg2() As String
        Tg2 = Split(Tag, ",")
        '   Initialize
        ReDim Dat(UBound(Tg2))
        ReDim Pll(UBound(Tg2))
        ReDim Ofs(UBound(Tg2))

        For i = 0 To UBound(Tg2)

            Ofs(i) = Ofst

        Next

        '   Make
        For i = 0 To UBound(Tg2)

            Dat(i) = HtmlTagGet(Txt, Ofs(i), Tg2(i), Pll(i))

            If Ofs(i) <> 0 AndAlso (MinOfs = -1 OrElse Ofs(i) < MinOfs) Then

                MinOfs = Ofs(i)
                l = i

            End If

        Next

        ' When every name came back with cursor 0, l is still 0, so the first name's empty result
        ' and a cursor of 0 are passed back.
        Ofst = Ofs(l)
        '   Output
        Pull = Pll(l)
        HtmlTagGets = Dat(l)
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/04/30  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function HomePage_MakeTable(ByRef Table(,) As String, ByRef Props(,) As String, Optional FlgTbl As Boolean = True) As String
        '   Declare
        Dim i As Integer, j As Integer
        ' Renders Table(column, row), the layout GetChart returns, as HTML rows with one td per
        ' column. Props(i, j) is inserted raw inside each td tag, and cell text is not escaped.
        ' FlgTbl adds the surrounding table element.
        Dim TblTmp As String = ""
        '   Initialize
        If FlgTbl = True Then TblTmp = "<table border=""1"" cellspacing=""1"" style=""border-collapse: collapse"" width=""100%"" bgcolor=""#FFFBF7"">"
        '   Make
        For j = 0 To UBound(Table, 2)

            TblTmp = TblTmp & "<tr>" & vbCrLf

            For i = 0 To UBound(Table, 1)
                TblTmp = Chr(9) & TblTmp & "<td " & Props(i, j) & ">" & vbCrLf
                TblTmp = Chr(9) & TblTmp & "<p style=""margin-top: 0; margin-bottom: 0"">" & vbCrLf
                TblTmp = Chr(9) & TblTmp & "<font size=""2"" face=""MS Reference Sans Serif"">" & Table(i, j) & "</font></td>" & vbCrLf

            Next i

            TblTmp = TblTmp & "</tr>" & vbCrLf

        Next j

        If FlgTbl = True Then TblTmp = TblTmp & "</table>" & vbCrLf

        Return TblTmp
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/04/30  (Sat)
    '+-------------------------------------------------------------------------------------------------------
    Public Function MakeTagA(href As String, Optional Txt As String = "", Optional Tar As String = "") As String

        ' MakeTagA("a.htm", "Top", "_blank") gives <a href="a.htm" target="_blank">Top</a>; the
        ' values are inserted without escaping.
        Dim sTmp As String = "<a href=""" & href & """"

        If Tar <> "" Then

            sTmp += " target=""" & Tar & """"

        End If

        sTmp += ">" & Txt & "</a>"

        Return sTmp

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/12/19  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function MakeTagP(Optional Txt As String = "", Optional Aln As String = "", Optional Stl As String = "") As String

        ' Each attribute is written only when it is non-empty: MakeTagP("Hi", "center") gives <p
        ' align="center">Hi</p>.
        Dim sTmp As String = "<p"

        If Aln <> "" Then

            sTmp += " align=""" + Aln + """"

        End If

        If Stl <> "" Then

            sTmp += " style=""" + Stl + """"

        End If

        sTmp += ">"
        sTmp += Txt + "</p>"

        Return sTmp

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/12/19  (Mon)
    '+-------------------------------------------------------------------------------------------------------
    Public Function MakeTagImg(Optional Src As String = "", Optional Alt As String = "", Optional Wd As Integer = -1, Optional Hg As Integer = -1) As String

        Dim sTmp As String = "<img border=""0"""

        If Src <> "" Then

            sTmp += " src=""" + Src + """"

        End If

        If Alt <> "" Then

            sTmp += " alt=""" + Alt + """"

        End If

        ' A size of -1 omits the attribute, while 0 is still written as width="0".
        If 0 <= Wd Then

            sTmp += " width=""" + CStr(Wd) + """"

        End If

        If 0 <= Hg Then

            sTmp += " height=""" + CStr(Hg) + """"

        End If

        sTmp += ">"

        Return sTmp

    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/05/04  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function MakeTagMeta(Name As String, Content As String) As String
        ' MakeTagMeta("robots", "noindex") gives <meta name="robots" content="noindex">.
        Return "<meta name=""" & Name & """ content=""" & Content & """>"
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/07/01  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Function ReplaceCommentTag(ByRef Ofst As Integer, Htm As String, Rep As String, Tag As String, Optional FlgAll As Boolean = False) As String
        '   Declare
        '   Initialize
        '   Make
        Do

            ' Replaces the text between the markers <!----Tag----> and <!----/Tag----> with Rep
            ' through MyStr.MidTokenReplace, searching from Ofst. Without FlgAll one replacement
            ' is made; with it the loop repeats until no opening marker remains after Ofst. Ofst
            ' itself is not changed.
            Dim j As Integer = Ofst

            ' When no opening marker is found, Htm is returned as it is, which also ends the
            ' FlgAll loop.
            If InStr(j, Htm, "<!----" & Tag & "---->") = 0 Then

                Return Htm

            End If

            '?   <!----###---->CRLF ＳＳＩで使っている<!----###---->をTxtで置換する
            Htm = MyStr.MidTokenReplace(j, Htm, Rep, "<!----" & Tag & "---->",
                                  "<!----/" & Tag & "---->", True)

        Loop While FlgAll = True
        '   Output
        ReplaceCommentTag = Htm
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/07/01  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Function GetCommentTag(ByRef Ofst As Integer, Htm As String, Tag As String) As String
        '   Declare
        '   Initialize
        '   Make
        Return MyStr.MidToken(Ofst, Htm, "<!----" & Tag & "---->", "<!----/" & Tag & "---->")
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2011/12/30  (Fri)
    '+-------------------------------------------------------------------------------------------------------
    Public Function XmlTagGet(Xml As String, Tag As String, Optional ByRef Ofs As Integer = 1, Optional Idx As Integer = 0, Optional ByRef Pull As String = "") As String

        '   Declare
        Dim i As Integer, j As Integer
        ' Returns the content of the Idx-th Tag element, counting from zero, at or after Ofs; Pull
        ' gets its attribute text and Ofs moves past its closing tag. "<Tag " is searched before
        ' "<Tag>", so an element with attributes later in the text wins over a bare one earlier.
        ' Returns "" when the element or its closing tag is missing.
        Dim iCnt As Integer = -1
        '   Initialize
        '   Make
        Do

            i = InStr(Ofs, Xml, "<" & Tag & " ")

            If i = 0 Then

                i = InStr(Ofs, Xml, "<" & Tag & ">")
                If i = 0 Then Return ""

            End If

            ' Trace for "<a x=1>p</a><a>q</a>" with Tag "a" and Idx 1. The first pass finds "<a "
            ' at 1, ">" at 7, Pull "x=1", content from 8, "</a>" at 9, and sets Ofs to 13. The
            ' second pass finds "<a>" at 13, content from 16 and "</a>" at 17, and returns "q"
            ' with Ofs 21.
            j = InStr(i, Xml, ">")
            ' i moves past "<", the tag name and one more character. When that is already beyond
            ' ">", the tag has no attributes and Pull is empty.
            i = i + Len(Tag) + 2

            If j <= i Then

                Pull = ""

            Else

                Pull = Mid(Xml, i, j - i)
                i = i + Len(Pull) + 1

            End If

            j = InStr(i, Xml, "</" & Tag & ">")
            If j = 0 Then Return ""
            Ofs = j + Len(Tag) + 3
            iCnt = iCnt + 1

        Loop Until Idx = iCnt

        Return Mid(Xml, i, j - i)
        '   Output
    End Function

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/05/20  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Structure TYPE_MAKE_RSS

        ''' <summary>
        ''' One RSS item as RssMakeAll writes it; Other is raw XML placed inside the item after the
        ''' description.
        ''' </summary>
        Dim Title As String
        Dim Link As String
        Dim PubDate As Date
        Dim Description As String
        Dim Other As String

    End Structure

    '!+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   指定するVBCからエラーはない
    '+-------------------------------------------------------------------------------------------------------
    '   修正日時    2012/05/20  (Sun)
    '+-------------------------------------------------------------------------------------------------------
    Public Function RssMakeAll(FileName As String,
                               Tit As String,
                               Lnk As String,
                               Des As String,
                               Lng As String,
                               PubDat As Date,
                               ByRef Itm() As TYPE_MAKE_RSS,
                               Optional FileMerge As String = "") As Boolean
        '   Declare
        Dim stmTxt As IO.StreamWriter
        ' Writes an RSS 2.0 file in UTF-8: a channel header from Tit, Lnk, Des, Lng and PubDat,
        ' then one item per entry. With FileMerge, items from that tab-separated file are added
        ' and the combined list is sorted newest first; without it the caller's order is kept.
        ' Text goes into the XML unescaped. Returns True when it completes, and file errors throw.
        Dim Htm As String
        Dim ItmWk() As TYPE_MAKE_RSS, ItmMrg() As TYPE_MAKE_RSS
        Dim NafSrt() As String = Nothing
        Dim VnaTim As Date
        Dim VbefDat As Date
        Dim DayOrd() As Integer
        Dim i As Integer
        Dim ObjRms As System.IO.StreamReader
        Dim DayTim() As Date = Nothing
        Dim Vl() As String
        Dim Itm2 As String
        '   Initialize
        VbefDat = DateValue(PubDat)
        VnaTim = TimeValue(PubDat)
        Htm = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & vbLf
        Htm = Htm & "<rss version=""2.0"">" & vbLf & vbLf
        Htm = Htm & "<channel>" & vbLf
        Htm = Htm & "<title>" & Tit & "</title>" & vbLf
        Htm = Htm & "<link>" & Lnk & "</link>" & vbLf
        Htm = Htm & "<description>" & Des & "</description>" & vbLf
        Htm = Htm & "<language>" & Lng & "</language>" & vbLf
        ' Weekday counts Sunday as 1, so Monday (2) takes the three letters at 2 * 3 - 2 = 4,
        ' "Mon"; the month name is cut the same way by Month. The time is appended as VB converts
        ' a Date to text, so its format follows the current culture. The +0900 offset is fixed.
        Htm = Htm & "<pubDate>" & Mid("SunMonTueWedThuFriSat", Weekday(VbefDat, FirstDayOfWeek.Sunday) * 3 - 2, 3) & ", " & MyCom.Get_ReedNum(DateAndTime.Day(VbefDat), "0", 2) & " " & Mid("JanFebMarAprMayJunJlyAugSepOctNovDec", Month(VbefDat) * 3 - 2, 3) & " " & Year(VbefDat) & " " & VnaTim & " +0900</pubDate>" & vbCrLf & vbCrLf
        MyArr.AddStr(NafSrt, Htm)
        ' ItmWk first refers to the caller's array, but the ReDim Preserve below gives it a new
        ' one, so merged items never reach Itm.
        ItmWk = Itm

        If FileMerge <> vbNullString Then

            ' The first three lines of the merge file are headers and are skipped unread.
            ObjRms = New System.IO.StreamReader(FileMerge)
            'コメント
            ObjRms.ReadLine()
            'ソート項目
            ObjRms.ReadLine()
            '説明コメント
            ObjRms.ReadLine()

            Do

                Itm2 = ObjRms.ReadLine

                If IsNothing(Itm2) Then Exit Do
                Vl = Split(Itm2, vbTab)
                ' Each line appends one item from its tab fields at the MCOL_* positions. The
                ' publish date goes through CDate, so its text must parse in the current culture.
                ReDim Preserve ItmWk(UBound(ItmWk) + 1)
                With ItmWk(UBound(ItmWk))
                    .Title = Vl(MCOL_TITLE)
                    .Link = Vl(MCOL_LINK)
                    .PubDate = CDate(Vl(MCOL_PUBLISH_DATE))
                    .Description = Vl(MCOL_DESCRIPTION)
                    .Other = Vl(MCOL_OTHER)
                End With

            Loop

            For i = 0 To UBound(ItmWk)
                MyArr.AddDate(DayTim, ItmWk(i).PubDate)
            Next

            ' Get_SortDate returns the item indexes in descending date order, and ItmMrg is built
            ' by following them, so the newest item comes first, whether it came from Itm or from
            ' the file.
            DayOrd = MySrt.Get_SortDate(DayTim, SortOrder.Descending)
            ReDim ItmMrg(UBound(ItmWk))

            For i = 0 To UBound(ItmWk)

                ItmMrg(i) = ItmWk(DayOrd(i))

            Next

            ObjRms.Close()

        Else

            ' Without a merge file, the items keep the caller's order.
            ItmMrg = ItmWk

        End If

        For i = 0 To UBound(ItmMrg)

            With ItmMrg(i)

                VbefDat = DateValue(.PubDate)
                VnaTim = TimeValue(.PubDate)
                Htm = "<item>" & vbLf
                Htm = Htm & "<title>" & .Title & "</title>" & vbLf
                Htm = Htm & "<link>" & .Link & "</link>" & vbLf
                Htm = Htm & "<pubDate>" & Mid("SunMonTueWedThuFriSat", Weekday(VbefDat, FirstDayOfWeek.Sunday) * 3 - 2, 3) & ", " & MyCom.Get_ReedNum(DateAndTime.Day(VbefDat), "0", 2) & " " & Mid("JanFebMarAprMayJunJlyAugSepOctNovDec", Month(VbefDat) * 3 - 2, 3) & " " & Year(VbefDat) & " " & VnaTim & " +0900</pubDate>" & vbLf

                ' An empty Description or Other is left out of the item entirely.
                If .Description <> "" Then

                    Htm = Htm & "<description>" & .Description & "</description>" & vbCrLf

                End If

                If .Other <> "" Then

                    Htm = Htm & .Other & vbCrLf

                End If

                Htm = Htm & "</item>" & vbLf
                Htm = Htm & vbLf

            End With

            MyArr.AddStr(NafSrt, Htm)

        Next

        Htm = Join(NafSrt, "")
        Htm = Htm & "</channel>" & vbLf
        Htm = Htm & "</rss>" & vbLf
        ' Encoding.UTF8 makes the writer start the file with a byte order mark, and False
        ' overwrites any existing file.
        stmTxt = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.UTF8)
        stmTxt.WriteLine(Htm)
        stmTxt.Close()
        '   Output
        Return True

    End Function

End Module
