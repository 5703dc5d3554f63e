Imports WakuVaccine

Public Class StartTests
    <Fact>
    Public Sub TheWindowOpensWithTheVersionAndBothPanesOnTheirPages()
        Using A As New App
            Assert.EndsWith(" 1.00", A.Run(Function() A.Form.Text))
            Assert.Equal(Program.URL_VERSION & "0100.htm", A.Run(Function() A.Form.WebMain.Source.ToString()))
            Assert.Equal(Program.URL_ADS, A.Run(Function() A.Form.WebAds.Source.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub TheCloseButtonClosesTheWindow()
        Using A As New App
            A.Run(Sub() A.Form.ButtonClose.PerformClick())
            App.Wait(Function() A.Form.IsDisposed)
            Assert.DoesNotContain(A.Form, Application.OpenForms.Cast(Of Form)())
        End Using
    End Sub
End Class
