' A plain stand-in for Visual Studio's debugger, not a debugger: it starts the exe that it is given
' under Mono's soft-debugger agent, answers the agent's handshake so that Debugger.IsAttached is
' True in the program, sends nothing more and waits until the program ends.
'   debugger.exe Program.exe
Module Program

    Function Main(args() As String) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim agentOptions = "--debug --debugger-agent=transport=dt_socket,address=127.0.0.1:" &
            CType(listener.LocalEndpoint, IPEndPoint).Port & ",server=n,suspend=n "
        Dim debuggee = Process.Start(New ProcessStartInfo("mono", agentOptions & """" & args(0) & """") With {.UseShellExecute = False})
        Do Until listener.Pending() OrElse debuggee.HasExited
            Threading.Thread.Sleep(100)
        Loop
        If debuggee.HasExited Then Return debuggee.ExitCode
        Using agent = listener.AcceptTcpClient()
            Dim handshake(12) As Byte, read, count As Integer
            Do
                count = agent.GetStream().Read(handshake, read, handshake.Length - read)
                read += count
            Loop Until count = 0 OrElse read = handshake.Length
            agent.GetStream().Write(handshake, 0, handshake.Length)
            debuggee.WaitForExit()
        End Using
        Return debuggee.ExitCode
    End Function
End Module
