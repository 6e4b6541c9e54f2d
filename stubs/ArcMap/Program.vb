' Stand-in for ArcMap: starts the add-ins as ArcMap would, with one layer a file named on the command line, then
' reads commands from standard input, one a line, and runs each on the WinForms thread.
Imports System.Threading
Imports System.Windows.Forms
Imports ArcMapStandIn

Module Program
    Public Sub Main(args As String())
        Dim invoker As New Form()
        Dim handle = invoker.Handle
        DialogWatcher.Echo = True
        Dim session As New Session(args)
        Console.WriteLine("ArcMap started: " & session.App.Doc.Map.LayerCount & " layer(s), " & session.App.Toolbars.Count & " toolbar(s), " & session.App.Extensions.Count & " extension(s)")
        Dim reader As New Thread(
            Sub()
                Dim line = Console.ReadLine()
                While line IsNot Nothing AndAlso line.Trim().ToLowerInvariant() <> "quit"
                    Dim cmd = line
                    invoker.Invoke(New MethodInvoker(Sub() RunLine(session, cmd)))
                    WaitSettled(invoker)
                    line = Console.ReadLine()
                End While
                ' Dialogs still up are closed first (the code that opened them goes on), then the host ends.
                While CBool(invoker.Invoke(New Func(Of Boolean)(AddressOf CloseDialogs)))
                    WaitSettled(invoker)
                End While
                invoker.Invoke(New MethodInvoker(Sub() RunLine(session, "quit")))
                invoker.BeginInvoke(New MethodInvoker(Sub() Application.ExitThread()))
            End Sub)
        reader.IsBackground = True
        reader.Start()
        Application.Run()
    End Sub

    ' The next line waits until this one has settled: its message boxes answered, or its dialog up.
    Private Sub WaitSettled(invoker As Form)
        While Not CBool(invoker.Invoke(New Func(Of Boolean)(AddressOf Session.Settled)))
            Thread.Sleep(20)
        End While
    End Sub

    Private Function CloseDialogs() As Boolean
        Dim up = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
        For Each f In up
            f.Close()
        Next
        Return up.Count > 0
    End Function

    Private Sub RunLine(session As Session, line As String)
        Try
            Console.Write(session.Run(line))
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        End Try
        Console.Out.Flush()
    End Sub
End Module
