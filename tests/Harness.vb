Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms

' Joins Form1 the way the program does, presses its buttons and reads the message boxes they open.
Friend Class Harness
    Inherits Global.ZusiChecker.My.MyApplication

    ' Creates and shows the main form through OnCreateMainForm, in the folder that holds FileCheck.exe.
    Shared Function StartMainForm() As Global.ZusiChecker.Form1
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim app As New Harness()
        app.OnCreateMainForm()
        app.MainForm.Show()
        Return CType(app.MainForm, Global.ZusiChecker.Form1)
    End Function

    ' Presses the button and returns "caption: text" of each message box it opens, closing them.
    Shared Function Press(button As Button) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Visible).ToList
                    seen.Add(box.Text & ": " & CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.Close()
                Next
            End Sub
        timer.Start()
        button.PerformClick()
        timer.Dispose()
        Return seen
    End Function

    ' Serves the folder with python3's http.server on 127.0.0.1, the stand-in for the checksum-list server.
    Shared Function Serve(folder As String, ByRef url As String) As Process
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim server As Process = Process.Start(New ProcessStartInfo("python3", String.Format("-m http.server --bind 127.0.0.1 --directory ""{0}"" {1}", folder, port)) With {.UseShellExecute = False})
        url = String.Format("http://127.0.0.1:{0}/", port)
        For i As Integer = 1 To 100
            Try
                Using client As New Sockets.TcpClient("127.0.0.1", port)
                End Using
                Return server
            Catch ex As Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        server.Kill()
        Throw New TimeoutException("http.server did not start")
    End Function

    Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function
End Class
