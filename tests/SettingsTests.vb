Imports WakuVaccine

Public Class SettingsTests
    <Fact>
    Public Sub WithNothingSavedTheHintTextsAndTheDefaultTimeComeBack()
        Try
            ' DeleteSetting throws ArgumentException when no settings section exists yet, and that
            ' case is ignored so the test also runs on a clean machine.
            DeleteSetting(GetType(FormMain).Assembly.GetName().Name)
        Catch ex As ArgumentException
        End Try
        Using A As New App
            A.Run(Sub()
                      Assert.Equal(Program.DEFAULT_LINK, A.Form.TextLink.Text)
                      Assert.Equal(Program.DEFAULT_TICKET_NUMBER, A.Form.TextTicketNumber.Text)
                      Assert.Equal(Program.DEFAULT_PW, A.Form.TextPW.Text)
                      Assert.Equal(Program.DEFAULT_VENUE, A.Form.TextVenueName.Text)
                      ' With nothing saved, the start time falls back to the fixed 9:00 on
                      ' 2021-06-06.
                      Assert.Equal(New DateTime(2021, 6, 6, 9, 0, 0), A.Form.DtPickerStart.Value)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesTheBoundsAndFieldsAndTheNextStartShowsThem()
        Dim Time As New DateTime(2021, 6, 7, 13, 45, 30)
        ' Disposing the first App closes the window, which is when the values get saved; the
        ' second App starts the program again and must read them back.
        Using A As New App
            A.Run(Sub()
                      A.Form.Bounds = New Rectangle(40, 50, 900, 700)
                      A.Form.TextLink.Text = "http://127.0.0.1:1/"
                      A.Form.TextTicketNumber.Text = "1234567890"
                      A.Form.TextPW.Text = "19600401"
                      A.Form.TextVenueName.Text = "市民病院"
                      ' The time includes seconds, so the assertion also checks that seconds
                      ' survive the save.
                      A.Form.DtPickerStart.Value = Time
                  End Sub)
        End Using
        Using A As New App
            A.Run(Sub()
                      Assert.Equal(New Rectangle(40, 50, 900, 700), A.Form.Bounds)
                      Assert.Equal("http://127.0.0.1:1/", A.Form.TextLink.Text)
                      Assert.Equal("1234567890", A.Form.TextTicketNumber.Text)
                      Assert.Equal("19600401", A.Form.TextPW.Text)
                      Assert.Equal("市民病院", A.Form.TextVenueName.Text)
                      Assert.Equal(Time, A.Form.DtPickerStart.Value)
                  End Sub)
        End Using
    End Sub
End Class
