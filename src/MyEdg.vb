Imports System.IO
Imports Microsoft.Web.WebView2.WinForms
''' <summary>
''' Keeps a table of auto-fill rules read from a text file and writes their values into the matching
''' page shown in a WebView2 control. It also records element values that page scripts post back,
''' and wraps the JavaScript calls that set, read and click elements by name, id, class or tag.
''' AutoComplete_Load must run before AutoComplete_Input, and the Get methods feed Message_Add
''' through the form's message handler.
''' </summary>
Module MyEdg

#Region "自動入力"

    Private AutoInputSiteUrl() As String
    Private AutoInputElementName() As String
    Private AutoInputText() As String
    Sub AutoComplete_Load(ByVal FileName As String)
        '自動入力ファイルの読み込み
        Dim SiteUrl As String = ""
        ' A missing file leaves the rule arrays unchanged, so AutoComplete_Input fills nothing.
        If File.Exists(FileName) = False Then Exit Sub

        Dim Sr As New StreamReader(FileName)
        While (True)
            Dim Ln As String = Sr.ReadLine()
            If IsNothing(Ln) = True Then
                Exit While
            ElseIf Ln Like "//*" = True OrElse InStr(Ln, ":") = 0 Then

            ElseIf Left(Ln, 1) = """" Then
                ' The site pattern set here applies to every following rule line until the next
                ' quoted line.
                SiteUrl = StrExcludeDblQuart(Ln)
            Else
                ' Splitting at the first colon only keeps any later colons in the text, so
                ' user:'a:b' gives the name user and the text 'a:b'.
                Dim Sp() As String = Split(Ln, ":", 2)
                AddStr(AutoInputSiteUrl, SiteUrl)
                AddStr(AutoInputElementName, Sp(0))
                AddStr(AutoInputText, Sp(1))
            End If
        End While
        Sr.Close()
    End Sub

    Public Sub AutoComplete_Input(ByVal ObjWeb As WebView2)
        '自動入力
        If IsNothing(AutoInputSiteUrl) = True Then Exit Sub
        ' The outer loop runs twice, so each matching rule is written into the page two times.
        For J As Integer = 0 To 1
            For I As Integer = 0 To UBound(AutoInputSiteUrl)
                ' Like treats the stored pattern as a wildcard pattern, with * and ? matched
                ' against the full current URL.
                If ObjWeb.Source.ToString() Like AutoInputSiteUrl(I) = True Then
                    ' Index 0 fills only the first element with that name, and the text is passed
                    ' on as a script expression.
                    SetElementByName(ObjWeb, AutoInputElementName(I), 0, AutoInputText(I))
                End If
            Next
        Next
    End Sub
#End Region

#Region "JavaScriptメッセージ"
    ''' <summary>
    ''' Parallel arrays that map an element key to the last value posted for it.
    ''' </summary>
    Public JavaElement() As String
    Public JavaMessage() As String
    ''' <summary>
    ''' A message such as "user,abc" splits at its first comma into the key user and the value abc.
    ''' A key that is already present has its value overwritten.
    ''' </summary>
    Sub Message_Add(ByVal Mes As String)
        'JavaScriptメッセージの記録

        Dim Sp() As String = Split(Mes, ",", 2)
        Dim Idx As Integer = HaveStr(JavaElement, Sp(0))
        If Idx < 0 Then
            AddStr(JavaElement, Sp(0))
            AddStr(JavaMessage, Sp(1))
        Else
            JavaMessage(Idx) = Sp(1)
        End If

    End Sub
    ''' <summary>
    ''' Returns Nothing when the key was never recorded or after Message_Clear.
    ''' </summary>
    Function Message_Get(ByVal Elm As String) As String
        'JavaScriptメッセージの取得

        Dim Idx As Integer = HaveStr(JavaElement, Elm)
        If Idx < 0 Then
            Message_Get = Nothing
        Else
            Message_Get = JavaMessage(Idx)
        End If

    End Function
    Sub Message_Clear()
        JavaElement = Nothing
        JavaMessage = Nothing
    End Sub
#End Region

#Region "javaScript制御"

    ''' <summary>
    ''' The value is inserted into the script without quotes, so a text value must bring its own,
    ''' for example 'abc'. The other setters add single quotes around the value.
    ''' </summary>
    Public Async Sub SetElementByName(ByVal web As WebView2, ByVal nam As String _
                                      , ByVal index As Integer, ByVal val As String, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの変更
        Await web.ExecuteScriptAsync("document.getElementsByName('" & nam & "')[" & index.ToString() & "]." & atr & " = " & val & ";")

    End Sub
    Public Async Sub SetElementValueByID(ByVal web As WebView2, ByVal id As String, ByVal val As String, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの変更
        Await web.ExecuteScriptAsync("document.getElementById('" & id & "')." & atr & " = '" & val & "';")

    End Sub
    Public Async Sub SetElementValueByClass(ByVal web As WebView2, ByVal nam As String, ByVal index As Integer, ByVal val As String, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの変更
        Await web.ExecuteScriptAsync("document.getElementsByClassName('" & nam & "')[" & index.ToString() & "]." & atr & " = '" & val & "';")

    End Sub
    Public Async Sub SetElementValueByTag(ByVal web As WebView2, ByVal tag As String, ByVal index As Integer, ByVal val As String, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの変更
        Await web.ExecuteScriptAsync("document.getElementsByTagName('" & tag & "')[" & index.ToString() & "]." & atr & " = '" & val & "';")

    End Sub

    ''' <summary>
    ''' Nothing is returned here; the script posts "name,value", which matches the format that
    ''' Message_Add splits.
    ''' </summary>
    Public Async Sub GetElementValueByName(ByVal Web As WebView2, ByVal nam As String, ByVal index As Integer, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの取得

        '値ゲット

        '「Web_WebMessageReceived」にエレメント値が送信される
        Await Web.ExecuteScriptAsync("window.chrome.webview.postMessage('" & nam & ",' + document.getElementsByName('" & nam & "')[" & index.ToString() & "]." & atr & ");")
    End Sub
    Public Async Sub GetElementValueByID(ByVal Web As WebView2, ByVal id As String, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの取得

        '値ゲット

        '「Web_WebMessageReceived」にエレメント値が送信される
        Await Web.ExecuteScriptAsync("window.chrome.webview.postMessage('" & id & ",' + document.getElementById('" & id & "')." & atr & ");")
    End Sub
    Public Async Sub GetElementValueByClass(ByVal Web As WebView2, ByVal nam As String, ByVal index As Integer, Optional ByVal atr As String = "value")
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントの取得

        '値ゲット

        '「Web_WebMessageReceived」にエレメント値が送信される
        Await Web.ExecuteScriptAsync("window.chrome.webview.postMessage('" & nam & ",' + document.getElementsByClassName('" & nam & "')[" & index.ToString() & "]." & atr & ");")
    End Sub

    Public Async Sub ClickElementByID(ByVal web As WebView2, ByVal id As String)
        ' Async Sub:値を返さない場合は本項目にする
        'エレメントのクリック

        Await web.ExecuteScriptAsync("document.getElementById('" & id & "').click();")
    End Sub
    ''' <summary>
    ''' ExecuteScriptAsync returns its result JSON-encoded, so the HTML arrives as a quoted, escaped
    ''' string literal.
    ''' </summary>
    Public Async Function GetHTML(ByVal web As WebView2) As Task(Of String)
        ' 戻り値が必要な場合は本項目

        Return Await web.ExecuteScriptAsync("document.documentElement.outerHTML;")
    End Function
#End Region

End Module
