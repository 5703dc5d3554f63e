' Stand-in for the Edge WebView2 control (Microsoft.Web.WebView2.Core), driving Debian's headless
' Chromium through chromedriver. Only the members the program calls.
Namespace Microsoft.Web.WebView2.Core

  ''' <summary>The page side of one WebView2 control; its work is done by the owning control.</summary>
  Public Class CoreWebView2
    Private ReadOnly owner As WinForms.WebView2

    Friend Sub New(owner As WinForms.WebView2)
      Me.owner = owner
    End Sub

    Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)
    Public Event DocumentTitleChanged As EventHandler(Of Object)
    Public Event HistoryChanged As EventHandler(Of Object)

    ''' <summary>Throws ArgumentException at once when uri is not an absolute URL.</summary>
    Public Sub Navigate(uri As String)
      Dim u As Uri = Nothing
      If uri Is Nothing OrElse Not uri.Contains(":") OrElse Not System.Uri.TryCreate(uri, UriKind.Absolute, u) Then
        Throw New ArgumentException("Not an absolute URI: " & uri, NameOf(uri))
      End If
      owner.Go(u.AbsoluteUri)
    End Sub

    Public ReadOnly Property Source As String
      Get
        Return owner.Url
      End Get
    End Property

    Public ReadOnly Property DocumentTitle As String
      Get
        Return owner.Title
      End Get
    End Property

    Friend Sub OnNewWindow(e As CoreWebView2NewWindowRequestedEventArgs)
      RaiseEvent NewWindowRequested(Me, e)
    End Sub

    Friend Sub OnTitle()
      RaiseEvent DocumentTitleChanged(Me, Nothing)
    End Sub

    Friend Sub OnHistory()
      RaiseEvent HistoryChanged(Me, Nothing)
    End Sub
  End Class

  Public Class CoreWebView2Environment
  End Class

  Public Class CoreWebView2CreationProperties
  End Class

  Public Class CoreWebView2SourceChangedEventArgs
    Inherits EventArgs
  End Class

  Public Class CoreWebView2NavigationStartingEventArgs
    Inherits EventArgs
  End Class

  Public Class CoreWebView2NavigationCompletedEventArgs
    Inherits EventArgs
  End Class

  Public Class CoreWebView2WebMessageReceivedEventArgs
    Inherits EventArgs
    Friend Message As String
    ''' <summary>
    ''' This stub returns Message for every posted message, with non-string values as their JSON
    ''' text. WebView2 instead throws ArgumentException when the page posted something other than a
    ''' string.
    ''' </summary>
    Public Function TryGetWebMessageAsString() As String
      Return Message
    End Function
  End Class

  Public Class CoreWebView2NewWindowRequestedEventArgs
    Inherits EventArgs
    Friend Sub New(uri As String)
      Me.Uri = uri
    End Sub
    Public ReadOnly Property Uri As String
    Public Property Handled As Boolean
  End Class

End Namespace
