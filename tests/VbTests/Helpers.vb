Imports System.IO
Imports System.Reflection

''' <summary>
''' What the tests share: the forms' Friend and Private members by name, the repository's folders,
''' a message pump, message boxes answered, and the serial-port, map and SQL Server stand-ins started as the README starts them.
''' </summary>
Module Helpers

    Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim p As PropertyInfo = target.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(target, Nothing)
        Return target.GetType().GetField(name, flags).GetValue(target)
    End Function

    Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    Function Root() As String
        Dim dir As String = TestContext.CurrentContext.TestDirectory
        While Not File.Exists(Path.Combine(dir, "FrontEnd.slnx"))
            dir = Path.GetDirectoryName(dir)
        End While
        Return dir
    End Function

    Function Output(ByVal project As String) As String
        Return Path.Combine(Root(), project, "bin", "Debug", "net48")
    End Function

    Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' A pty for serial port com (COM1: ...), its other end running command, as start.sh makes it.
    ''' </summary>
    Function SerialPort(ByVal com As String, ByVal command As String) As Process
        Dim link As String = Path.Combine(Path.GetTempPath(), "test-" & com & "-" & Process.GetCurrentProcess().Id)
        Environment.SetEnvironmentVariable("COREDLL_" & com, link)
        Dim socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,link=" & link & ",raw,echo=0 exec:""" & command & """") With {.UseShellExecute = False})
        Dim waited As Integer = 0
        While Not File.Exists(link) AndAlso waited < 5000
            Threading.Thread.Sleep(50)
            waited += 50
        End While
        Return socat
    End Function

    Function GpsReceiver(ByVal com As String) As Process
        Dim dir As String = Output("stubs/GpsReceiver")
        Return SerialPort(com, "mono " & dir & "/GpsReceiver.exe " & dir & "/track.txt")
    End Function

    ''' <summary>
    ''' The SQL Server stand-in on 127.0.0.1:1433, reached with Integrated Security as start.sh sets it up.
    ''' </summary>
    Function SqlServer() As Process
        Dim users As String = Path.Combine(Path.GetTempPath(), "test-ntlm-" & Process.GetCurrentProcess().Id)
        File.WriteAllText(users, "FRONTEND:" & Environment.UserName & ":northwind" & vbLf)
        Environment.SetEnvironmentVariable("NTLM_USER_FILE", users)
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", Output("stubs/SqlServer") & "/SqlServer.exe") With {.UseShellExecute = False})
        Dim waited As Integer = 0
        While waited < 5000
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", 1433)
                End Using
                Exit While
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
                waited += 100
            End Try
        End While
        Return server
    End Function

    ''' <summary>
    ''' The map service stand-in on port, made the web proxy as start.sh makes it through http_proxy.
    ''' </summary>
    Function MapService(ByVal port As Integer) As Process
        Dim service As Process = Process.Start(New ProcessStartInfo("mono", Output("stubs/MapService") & "/MapService.exe " & port) With {.UseShellExecute = False})
        Threading.Thread.Sleep(1500)
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & port)
        Return service
    End Function

    ''' <summary>
    ''' Does what a user does and presses the first button of each message box that it shows;
    ''' returns how many it showed.
    ''' </summary>
    Function MessageBoxesShownBy(ByVal act As Action) As Integer
        Dim answered As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If box.GetType().Name = "MessageBoxForm" AndAlso Not answered.Contains(box) Then
                                           answered.Add(box)
                                           box.Controls.OfType(Of Button)().First().PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        act()
        timer.Stop()
        Return answered.Count
    End Function

    Sub Kill(ByVal p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit()
    End Sub

End Module
