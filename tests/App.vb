Imports System.Reflection
Imports WakuVaccine

''' <summary>
''' Starts the program as its users do (its own entry point, on a UI thread of its own) and
''' reaches its window, which the program drives as the default instance FormMain.
''' </summary>
Friend Class App
    Implements IDisposable

    Public ReadOnly Form As FormMain
    ' Every start runs on this one thread: Mono's WinForms hands awaited work to the first UI
    ' thread it saw, so the program's windows must all live on it.
    Private Shared ReadOnly Starts As New Concurrent.BlockingCollection(Of ManualResetEvent)
    Private Shared Ui As Thread
    Private ReadOnly Ended As New ManualResetEvent(False)

    Public Sub New()
        SyncLock Starts
            If Ui Is Nothing Then
                Dim Main As MethodInfo = GetType(FormMain).Assembly.EntryPoint
                Ui = New Thread(Sub()
                                    For Each Done In Starts.GetConsumingEnumerable()
                                        Main.Invoke(Nothing, New Object() {New String() {}})
                                        Done.Set()
                                    Next
                                End Sub)
                Ui.SetApartmentState(ApartmentState.STA)
                Ui.IsBackground = True
                Ui.Start()
            End If
        End SyncLock
        Starts.Add(Ended)
        Form = Wait(Function() Application.OpenForms.OfType(Of FormMain)().FirstOrDefault(Function(f) f.Visible), 30, "form")
        Wait(Function() Run(Function() Form.WebMain.CoreWebView2 IsNot Nothing AndAlso Form.WebAds.CoreWebView2 IsNot Nothing), 30, "browsers")
    End Sub

    ''' <summary>Runs f on the window's thread.</summary>
    Public Function Run(Of T)(f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Form.Invoke(a)
    End Sub

    ''' <summary>Polls f until it gives a value other than Nothing/False, or fails after the time.</summary>
    Public Shared Function Wait(Of T)(f As Func(Of T), Optional Seconds As Integer = 30, Optional What As String = "") As T
        Dim Limit As Date = Now.AddSeconds(Seconds)
        Do
            Try
                Dim r As T = f()
                If r IsNot Nothing AndAlso Not r.Equals(False) Then Return r
            Catch ex As InvalidOperationException
            End Try
            If Now > Limit Then Throw New TimeoutException("waited " & Seconds & " s " & What)
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>Does a on the window's thread and returns the text of the message box it shows, closing it.</summary>
    Public Function Message(a As Action) As String
        Dim Boxes = Function() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm")
        Wait(Function() Not Boxes().Any(), 10, "the last message box to go")
        Form.BeginInvoke(a)
        Dim Box As Form = Wait(Function() Boxes().FirstOrDefault(), 10, "a message box")
        Dim Text As String = CStr(Box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Box))
        Run(Sub() Box.Close())
        Return Text
    End Function

    ''' <summary>The colour of a plain placeholder image.</summary>
    Public Shared Function Colour(Img As Image) As Color
        Return CType(Img, Bitmap).GetPixel(4, 4)
    End Function

    ''' <summary>Puts a recording xdg-open first on PATH; what it is handed goes into the file returned.</summary>
    Public Shared Function RecordOutsideBrowser() As String
        Dim Dir As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "bin-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Dir)
        IO.File.WriteAllText(IO.Path.Combine(Dir, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s\n' ""$1"" >> ""$0.got""" & vbLf)
        Process.Start("chmod", "+x " & IO.Path.Combine(Dir, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return IO.Path.Combine(Dir, "xdg-open.got")
    End Function

    ''' <summary>What the recording xdg-open has been handed, once its whole line is written.</summary>
    Public Shared Function Handed(Got As String) As String
        Return Wait(Function()
                        Dim Text As String = If(IO.File.Exists(Got), IO.File.ReadAllText(Got), "")
                        Return If(Text.EndsWith(vbLf), Text, Nothing)
                    End Function, 10, "xdg-open").Trim()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.BeginInvoke(Sub() Form.Close())
        Ended.WaitOne(30000)
    End Sub
End Class
