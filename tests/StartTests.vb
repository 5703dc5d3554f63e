Imports WakuVaccine

Public Class StartTests
    <Fact>
    Public Sub TheWindowOpensWithTheVersionAndBothPanesOnTheirPages()
        Using A As New App
            Assert.EndsWith(" 1.00", A.Run(Function() A.Form.Text))
            Assert.Equal(Program.URL_VERSION & "0100.htm", A.Run(Function() A.Form.WebMain.Source.ToString()))
            ' The second pane opens on a fixed page, while the main pane's page is built from
            ' URL_VERSION.
            Assert.Equal("https://www.toolmaker.example/Version/Vaccine/TopPage_Ads.htm", A.Run(Function() A.Form.WebAds.Source.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub HelpHandsTheVendorPageToTheOutsideBrowser()
        Dim Got As String = App.RecordOutsideBrowser()
        Using A As New App
            ' Starting the program leaves no 履歴.lnk in its folder.
            Assert.False(IO.File.Exists(IO.Path.Combine(MyCom.AppPath, "履歴.lnk")))
            A.Run(Sub() A.Form.ButtonHelp.PerformClick())
            ' Help sends the page the main pane opens at start to xdg-open rather than loading it
            ' in the window.
            Assert.Equal(Program.URL_VERSION & "0100.htm", App.Handed(Got))
        End Using
    End Sub

    <Fact>
    Public Sub TheCloseButtonClosesTheWindow()
        Using A As New App
            A.Run(Sub() A.Form.ButtonClose.PerformClick())
            ' Close finishes through the window's messages, so the test waits for disposal before
            ' checking that the form left OpenForms.
            App.Wait(Function() A.Form.IsDisposed)
            Assert.DoesNotContain(A.Form, Application.OpenForms.Cast(Of Form)())
        End Using
    End Sub
End Class
