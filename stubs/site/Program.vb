' Stand-in for the municipality's reservation site: a small local test server, not the real site.
' Usage: mono site.exe PORT [DATAFILE]   (DATAFILE defaults to site.txt beside the .exe)
Module Program
    ReadOnly Tickets As New Dictionary(Of String, String)          ' ticket number -> birth date
    ReadOnly Venues As New List(Of KeyValuePair(Of String, String())) ' name -> free dates
    ReadOnly Sessions As New Dictionary(Of String, String)         ' session id -> ticket ("" = not logged in)

    Sub Main(args As String())
        Dim dataPath = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.txt"))
        For Each line In File.ReadAllLines(dataPath, Encoding.UTF8)
            Dim f = line.Split(","c)
            If f.Length < 3 OrElse line.StartsWith("#") Then Continue For
            If f(0) = "ticket" Then Tickets(f(1).Trim()) = f(2).Trim()
            If f(0) = "venue" Then Venues.Add(New KeyValuePair(Of String, String())(f(1).Trim(),
                f(2).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)))
        Next
        Dim listener As New HttpListener()
        Dim prefix = "http://127.0.0.1:" & args(0) & "/"
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("listening on " & prefix)
        Console.Out.Flush()
        Do
            Dim ctx = listener.GetContext()
            Try
                Handle(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Try
                    ctx.Response.StatusCode = 500
                Catch
                End Try
            Finally
                Try
                    ctx.Response.Close()
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Handle(ctx As HttpListenerContext)
        Dim req = ctx.Request, res = ctx.Response
        ' Query strings are decoded from the raw URL as UTF-8 (Chromium percent-encodes forms in UTF-8).
        Dim raw = req.RawUrl, q = raw.IndexOf("?"c)
        Dim query = HttpUtility.ParseQueryString(If(q < 0, "", raw.Substring(q + 1)), Encoding.UTF8)
        Dim p = req.Url.AbsolutePath
        Dim sid = GetSession(req, res)
        Dim ticket As String
        SyncLock Sessions
            ticket = Sessions(sid)
        End SyncLock

        If p = "/" Then
            Send(res, 200, "ログイン", LoginPage)
        ElseIf p = "/login" AndAlso req.HttpMethod = "POST" Then
            Dim form = HttpUtility.ParseQueryString(New StreamReader(req.InputStream, Encoding.UTF8).ReadToEnd(), Encoding.UTF8)
            Dim id = If(form("id"), "").Trim(), birth As String = Nothing
            ' Only those eligible (prio_tgt ticked) may log in.
            If id <> "" AndAlso Tickets.TryGetValue(id, birth) AndAlso birth = If(form("pwd"), "").Trim() AndAlso form("prio") = "1" Then
                SyncLock Sessions
                    Sessions(sid) = id
                End SyncLock
                Send(res, 200, "OK", "ok")
            Else
                Send(res, 403, "NG", "ng")
            End If
        ElseIf p = "/help" Then
            Send(res, 200, "ヘルプ", "<h1>ヘルプ</h1><p>接種券番号と生年月日（8桁）でログインし、接種会場を検索して予約して下さい。</p>")
        ElseIf ticket = "" AndAlso (p = "/mypage" OrElse p.StartsWith("/reservation/")) Then
            res.StatusCode = 302
            res.AddHeader("Location", "/")
        ElseIf p = "/mypage" Then
            Send(res, 200, "マイページ", "<h1>マイページ</h1><p>接種券番号: <span id=""ticket_number"">" & H(ticket) &
                 "</span></p><p><a href=""/reservation/calendar"">ワクチン接種を予約する</a></p>")
        ElseIf p = "/reservation/calendar" Then
            Send(res, 200, "予約カレンダー", CalendarPage)
        ElseIf p = "/reservation/search" Then
            Dim name = If(query("name"), ""), rows As New StringBuilder()
            For Each v In Venues
                If v.Key.Contains(name) AndAlso v.Value.Length > 0 Then
                    rows.Append("<tr><td><input type=""radio"" name=""search_medical_table_radio"" value=""" & H(v.Key) &
                                """></td><td>" & H(v.Key) & "</td><td>空き " & v.Value.Length & " 日</td></tr>")
                End If
            Next
            Dim body = "<h1>接種会場の検索結果</h1><p>検索: " & H(name) & "</p>"
            If rows.Length = 0 Then
                body &= "<p>予約できる接種会場はありません</p><p><a href=""/reservation/calendar"">戻る</a></p>"
            Else
                body &= "<form action=""/reservation/select"" method=""get""><table>" & rows.ToString() &
                        "</table><button id=""btn_select_medical"">選択</button></form>"
            End If
            Send(res, 200, "接種会場の検索結果", body)
        ElseIf p = "/reservation/select" Then
            Dim name = If(query("search_medical_table_radio"), "")
            Dim found = Venues.Find(Function(v) v.Key = name)
            If found.Key Is Nothing Then
                Send(res, 200, "予約カレンダー", "<p>接種会場が選択されていません。</p><p><a href=""/reservation/calendar"">戻る</a></p>")
            Else
                Dim dates As New StringBuilder()
                For Each d In found.Value
                    dates.Append("<li>" & H(d) & "</li>")
                Next
                Send(res, 200, "予約カレンダー", "<h1>予約カレンダー</h1><h2 id=""venue_name"">" & H(found.Key) &
                     "</h2><p>空いている日:</p><ul id=""free_dates"">" & dates.ToString() & "</ul>")
            End If
        Else
            Send(res, 404, "見つかりません", "<p>ページが見つかりません。</p>")
        End If
    End Sub

    ' Returns the browser's session id, making a new session (and cookie) when it has none.
    Function GetSession(req As HttpListenerRequest, res As HttpListenerResponse) As String
        Dim sid As String = Nothing
        For Each c In If(req.Headers("Cookie"), "").Split(";"c)
            If c.Trim().StartsWith("sid=") Then sid = c.Trim().Substring(4)
        Next
        SyncLock Sessions
            If sid Is Nothing OrElse Not Sessions.ContainsKey(sid) Then
                sid = Guid.NewGuid().ToString("N")
                Sessions(sid) = ""
                res.AddHeader("Set-Cookie", "sid=" & sid & "; Path=/; HttpOnly")
            End If
        End SyncLock
        Return sid
    End Function

    Function H(s As String) As String
        Return HttpUtility.HtmlEncode(s)
    End Function

    Sub Send(res As HttpListenerResponse, status As Integer, title As String, body As String)
        Dim html = "<!DOCTYPE html><html lang=""ja""><head><meta charset=""utf-8""><title>" & H(title) &
                   "</title></head><body>" & body & "</body></html>"
        Dim bytes = New UTF8Encoding(False).GetBytes(html)
        res.StatusCode = status
        res.ContentType = "text/html; charset=utf-8"
        res.ContentLength64 = bytes.Length
        res.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Const LoginPage As String = "<h1>ワクチン接種予約 ログイン</h1>
<p>接種券番号 <input id=""login_id""></p>
<p>生年月日(YYYYMMDD) <input name=""login_pwd"" type=""password""></p>
<p><label><input type=""checkbox"" name=""prio_tgt""> 予約の対象者です</label></p>
<p><button id=""btn_login"" type=""button"" onclick=""login()"">ログイン</button></p>
<p id=""login_message""></p>
<p><a id=""link_help"" href=""/help"" target=""_blank"">ヘルプ</a></p>
<script>
function login() {
  var b = new URLSearchParams();
  b.append('id', document.getElementById('login_id').value);
  b.append('pwd', document.getElementsByName('login_pwd')[0].value);
  b.append('prio', document.getElementsByName('prio_tgt')[0].checked ? '1' : '0');
  fetch('/login', { method: 'POST', body: b, credentials: 'same-origin' }).then(function (r) {
    if (r.ok) { location.href = '/mypage'; }
    else { document.getElementById('login_message').textContent = 'ログインできませんでした。接種券番号と生年月日を確認して下さい。'; }
  }).catch(function () { document.getElementById('login_message').textContent = '通信エラーです。'; });
}
</script>"

    Const CalendarPage As String = "<h1>予約カレンダー</h1>
<div id=""calendar""><p>接種会場を選ぶと、空いている日が表示されます。</p></div>
<button id=""btn_Search_Medical"" type=""button"" onclick=""document.getElementById('search_medical').hidden = false"">接種会場を探す</button>
<form id=""search_medical"" action=""/reservation/search"" method=""get"" hidden>
<p>接種会場名 <input id=""medical_institution_name"" name=""name""> <button id=""btn_search_medical"">検索</button></p>
</form>"
End Module
