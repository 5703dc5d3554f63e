Imports WakuVaccine

Public Class StartNowTests
    <Fact>
    Public Sub AMissingFieldOrABadLinkShowsItsMessageAndStartsNothing()
        Using A As New App
            A.Run(Sub() A.Form.ButtonStop.PerformClick())
            ' Each check sets the three fields, reads the message box that Start now shows, and
            ' confirms nothing began: SectionMode stays WAIT and the progress bar stays at 0.
            Dim Check = Sub(Link As String, Ticket As String, Pw As String, Expected As String)
                            A.Run(Sub()
                                      A.Form.TextLink.Text = Link
                                      A.Form.TextTicketNumber.Text = Ticket
                                      A.Form.TextPW.Text = Pw
                                  End Sub)
                            Assert.Equal(Expected, A.Message(Sub() A.Form.ButtonStart.PerformClick()))
                            Assert.Equal(Program.SECTION.WAIT, Program.SectionMode)
                            Assert.Equal(0, A.Run(Function() A.Form.PBar.Value))
                        End Sub
            Check("", "1", "2", "リンクURLを設定してください。")
            ' The default ticket number counts as unset, since it is what an empty field shows
            ' (see SettingsTests).
            Check("http://127.0.0.1:1/", Program.DEFAULT_TICKET_NUMBER, "2", "接種券番号を設定してください。")
            Check("http://127.0.0.1:1/", "1", "", "パスワードを設定してください。")
            ' Text that is not a URL passes the empty-field check but fails the link check.
            Check("予約サイト", "1", "2", "リンクURLが可笑しいです。確認してください。")
        End Using
    End Sub
End Class
