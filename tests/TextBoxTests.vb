Imports WakuVaccine

Public Class TextBoxTests
    <Fact>
    Public Sub CharactersThatWouldBreakThePageScriptsAreDroppedAndTheHintsStay()
        Using A As New App
            A.Run(Sub()
                      A.Form.TextTicketNumber.Text = "12'34\56" & vbCrLf
                      Assert.Equal("123456", A.Form.TextTicketNumber.Text)
                      A.Form.TextVenueName.Text = Program.DEFAULT_VENUE
                      Assert.Equal(Program.DEFAULT_VENUE, A.Form.TextVenueName.Text)
                      A.Form.TextPW.Text = Program.DEFAULT_PW
                      Assert.Equal(Program.DEFAULT_PW, A.Form.TextPW.Text)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub EnteringABoxSelectsAllOfIt()
        Using A As New App
            A.Run(Sub()
                      A.Form.TextLink.Text = "http://127.0.0.1:1/"
                      A.Form.TextPW.Select()
                      A.Form.TextLink.Select()
                  End Sub)
            App.Wait(Function() A.Run(Function() A.Form.TextLink.SelectionLength = Len("http://127.0.0.1:1/")), 5)
        End Using
    End Sub
End Class
