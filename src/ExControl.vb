Namespace ExControl
    ''' <summary>
    ''' The browser control that MyWeb.GetSource reads its document from.
    ''' </summary>
    Public Class ExWebBrowser
        Inherits WebBrowser
    End Class
End Namespace
