''' <summary>
''' Stand-in for the J1939/CAN to Modbus/JBus gateway at the far end of the configurator's serial
''' line. It is not the device: it answers the Modbus RTU requests that the configurator sends, as
''' the configurator expects the device to, and prints one line for each request it handles.
''' Usage: Gateway PORT ADDRESS MODE FRAMES_FILE
'''   PORT: the serial port (the far end of a pty pair); ADDRESS: its Modbus / JBus address;
'''   MODE: modbus or jbus; FRAMES_FILE: where the 29 program frames go once the last one is in.
''' </summary>
Module Gateway
    Const FrameSize As Integer = 2048
    Const FrameCount As Integer = 29

    Private Address As Byte
    Private JBus As Boolean
    ''' <summary>The register that the program command writes and the address scan reads.</summary>
    Private ProgramRegister As UInt16
    Private ReadOnly Frames(FrameCount - 1)() As Byte

    Sub Main(args As String())
        Address = CByte(args(1))
        JBus = args(2).ToLowerInvariant() = "jbus"
        Using port As New SerialPort(args(0), 9600, Parity.None, 8, StopBits.One)
            port.Open()
            Log("listening on " & args(0) & " at address " & Address & ", " & ModeName())
            Do
                Dim request = ReadRequest(port)
                If request Is Nothing Then Continue Do
                Dim answer = Handle(request, args(3))
                If answer IsNot Nothing Then
                    port.Write(answer, 0, answer.Length)
                Else
                    port.DiscardInBuffer()
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' One request: address and function, then the rest by the function's length (2053 bytes for
    ''' a program frame, 8 for the others). Nothing when it stops short.
    ''' </summary>
    Private Function ReadRequest(port As SerialPort) As Byte()
        port.ReadTimeout = SerialPort.InfiniteTimeout
        Dim first = CByte(port.ReadByte())
        port.ReadTimeout = 500
        Try
            Dim code = CByte(port.ReadByte())
            Dim request(If(code = &H41, FrameSize + 5, 8) - 1) As Byte
            request(0) = first
            request(1) = code
            Dim count = 2
            Do While count < request.Length
                count += port.Read(request, count, request.Length - count)
            Loop
            Return request
        Catch ex As TimeoutException
            Log("incomplete request: no answer")
            Return Nothing
        End Try
    End Function

    ''' <summary>The answer to one request, or Nothing where the device gives none.</summary>
    Private Function Handle(request As Byte(), framesFile As String) As Byte()
        Dim size = request.Length
        If Crc(request, size - 2) <> (request(size - 2) Or CInt(request(size - 1)) << 8) Then
            Log("bad CRC: no answer")
            Return Nothing
        End If
        If request(0) <> Address Then
            Log("request for address " & request(0) & ": no answer")
            Return Nothing
        End If
        Dim register = CInt(request(2)) << 8 Or request(3)
        Dim value = CInt(request(4)) << 8 Or request(5)
        Select Case request(1)
            Case 4
                If register = If(JBus, 39100, 9100) AndAlso value = 1 Then
                    Log("read of input register " & register & ": " & ProgramRegister)
                    Return WithCrc({Address, 4, 2, CByte(ProgramRegister >> 8), CByte(ProgramRegister And &HFF)})
                End If
            Case 6
                If register = If(JBus, 49100, 9100) Then
                    ProgramRegister = CUShort(value)
                    Log("write of " & value & " to register " & register & ": echoed")
                    Return request
                End If
            Case &H41
                Return TakeFrame(request, framesFile)
        End Select
        Log("function " & request(1) & " for register " & register & " in " & ModeName() & " mode: no answer")
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps one program frame and acknowledges it. Frame 28 finishes the program: the frames are
    ''' written out and the new address and mode of frame 24 take effect.
    ''' </summary>
    Private Function TakeFrame(request As Byte(), framesFile As String) As Byte()
        Dim number = request(2)
        If number >= FrameCount Then
            Log("frame " & number & ": no answer")
            Return Nothing
        End If
        Frames(number) = New Byte(FrameSize - 1) {}
        Array.Copy(request, 3, Frames(number), 0, FrameSize)
        Dim finished = number = FrameCount - 1
        Dim answer = WithCrc({Address, &H41, number, CByte(If(finished, 1, 0))})
        Log("frame " & number & " kept")
        If finished Then
            Using output As New FileStream(framesFile, FileMode.Create, FileAccess.Write)
                For Each frame In Frames
                    output.Write(If(frame, New Byte(FrameSize - 1) {}), 0, FrameSize)
                Next
            End Using
            Address = Frames(24)(2)
            JBus = (Frames(24)(1) And 2) <> 0
            Log("programmed: now address " & Address & ", " & ModeName() & "; frames written to " & framesFile)
        End If
        Return answer
    End Function

    ''' <summary>The message with its Modbus CRC appended, low byte first.</summary>
    Private Function WithCrc(message As Byte()) As Byte()
        Dim code = Crc(message, message.Length)
        Dim answer(message.Length + 1) As Byte
        message.CopyTo(answer, 0)
        answer(message.Length) = CByte(code And &HFF)
        answer(message.Length + 1) = CByte(code >> 8)
        Return answer
    End Function

    ''' <summary>Modbus CRC-16 (polynomial &amp;HA001, start &amp;HFFFF) of the first count bytes.</summary>
    Private Function Crc(data As Byte(), count As Integer) As Integer
        Dim code = &HFFFF
        For i = 0 To count - 1
            code = code Xor data(i)
            For bit = 1 To 8
                code = If((code And 1) <> 0, (code >> 1) Xor &HA001, code >> 1)
            Next
        Next
        Return code
    End Function

    Private Function ModeName() As String
        Return If(JBus, "JBus", "Standard Modbus")
    End Function

    Private Sub Log(line As String)
        Console.WriteLine(line)
        Console.Out.Flush()
    End Sub
End Module
