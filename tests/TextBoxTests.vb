Imports System.Reflection
Imports WakuVaccine

Public Class TextBoxTests
    <Fact>
    Public Sub CharactersThatWouldBreakThePageScriptsAreDropped()
        Using A As New App
            A.Run(Sub()
                      ' Apostrophe, backslash and CR/LF are dropped as the text is set, leaving
                      ' only the digits.
                      A.Form.TextTicketNumber.Text = "12'34\56" & vbCrLf
                      Assert.Equal("123456", A.Form.TextTicketNumber.Text)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TheFirstClickAfterEnteringABoxSelectsAllOfIt()
        Using A As New App
            ' A left click at X in the box, as the window system hands it to the box.
            Dim Click = Sub(Box As TextBox, X As Integer)
                            ' &H201 and &H202 are the Win32 left-button down and up messages;
                            ' wParam 1 on the down message flags the left button, and lParam packs
                            ' Y = 5 in the high word and X in the low word.
                            For Each Msg In {&H201, &H202}
                                ' WndProc is protected, so it is reached by reflection to make the
                                ' box handle the click as it would one from the window system.
                                GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Box,
                                    New Object() {Message.Create(Box.Handle, Msg, New IntPtr(If(Msg = &H201, 1, 0)), New IntPtr(&H50000 Or X))})
                            Next
                        End Sub
            A.Run(Sub()
                      A.Form.TextLink.Text = "http://127.0.0.1:1/"
                      ' Focus moves into TextLink from another box, so the next click counts as
                      ' the first click after entering.
                      A.Form.TextPW.Select()
                      A.Form.TextLink.Select()
                      Click(A.Form.TextLink, 5)
                      Assert.Equal(Len("http://127.0.0.1:1/"), A.Form.TextLink.SelectionLength)
                      ' The second click is an ordinary one and collapses the selection, so
                      ' select-all happens only on the first click.
                      Click(A.Form.TextLink, 60)
                      Assert.Equal(0, A.Form.TextLink.SelectionLength)
                  End Sub)
        End Using
    End Sub
End Class
