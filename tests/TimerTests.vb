Imports WakuVaccine

Public Class TimerTests
    <Fact>
    Public Sub TheTimerButtonSwapsItsImageAndStartsNowOnceTheSetTimeHasCome()
        Using A As New App
            ' The set time is the day's last second: a run in the day's last seconds waits for the next day.
            Dim Rest As TimeSpan = Today.AddDays(1) - Now
            If Rest < TimeSpan.FromSeconds(5) Then Thread.Sleep(Rest + TimeSpan.FromMilliseconds(100))
            A.Run(Sub()
                      A.Form.TextLink.Text = ""
                      A.Form.DtPickerStart.Value = Today.AddHours(23).AddMinutes(59).AddSeconds(59)
                      A.Form.CheckTimer.Checked = True
                  End Sub)
            Assert.Equal(App.Colour(Global.WakuVaccine.My.Resources.TIMER_ON), App.Colour(A.Run(Function() A.Form.CheckTimer.Image)))
            Assert.True(A.Run(Function() A.Form.TimerStart.Enabled))
            Thread.Sleep(500)
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) f.GetType().Name = "MessageBoxForm")

            ' The set time has passed: Start now runs by itself and, with no link, says so.
            Assert.Equal("リンクURLを設定してください。", A.Message(Sub() A.Form.DtPickerStart.Value = Today))
            Assert.False(A.Run(Function() A.Form.TimerStart.Enabled))
            Assert.False(A.Run(Function() A.Form.CheckTimer.Checked))
            Assert.Equal(App.Colour(Global.WakuVaccine.My.Resources.TIMER_OFF), App.Colour(A.Run(Function() A.Form.CheckTimer.Image)))
            Thread.Sleep(500)
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) f.GetType().Name = "MessageBoxForm")
        End Using
    End Sub
End Class
