''' <summary>
''' Starts the gateway stand-in (stubs/start-gateway) on a pty linked as a COM port in a folder,
''' and stops it again.
''' </summary>
Public Class GatewayStandIn
    Implements IDisposable

    Private ReadOnly ProcessIds As Integer()
    Private ReadOnly LogFile As String

    Public Sub New(folder As String, address As Integer, mode As String, Optional port As String = "COM5")
        Dim script = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "start-gateway"))
        Dim start As New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}"" {2} {3} {4}", script, folder, address, mode, port)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using starter = Process.Start(start)
            ProcessIds = starter.StandardOutput.ReadToEnd().Split({" "c, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Integer.Parse).ToArray()
            starter.WaitForExit()
        End Using
        LogFile = Path.Combine(folder, port & ".log")
    End Sub

    ''' <summary>The lines the stand-in printed, one for each request it handled.</summary>
    Public Function Log() As String
        Using reader As New StreamReader(New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each id In ProcessIds
            Try
                Using running = Process.GetProcessById(id)
                    running.Kill()
                    running.WaitForExit()
                End Using
            Catch ex As ArgumentException
            End Try
        Next
    End Sub
End Class
