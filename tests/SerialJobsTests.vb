''' <summary>
''' Scan Available COM, Connect / Disconnect, Scan current Address and Mode and Program Config,
''' through the window's buttons, with the gateway stand-in at the far end of the serial line.
''' </summary>
Public Class SerialJobsTests

    ''' <summary>
    ''' SerialPort1 is the form's port. The tests read its open state and settings directly.
    ''' </summary>
    Private Shared Function Port(h As FormHarness) As SerialPort
        Return CType(h.Item("SerialPort1"), SerialPort)
    End Function

    <Fact>
    Public Sub ScanAvailableCom_ReportsTheStandInsPort()
        Using h As New FormHarness()
            ' Before any gateway process runs, no port is found, and the text ends with a newline.
            Assert.Equal({"No  any Available COM Port." & vbNewLine}, FormHarness.Answering(Sub() h.Click("btnScanAvailableCOM")))
            ' Runs the gateway as COM3 in the working folder. Its processes are killed when the
            ' Using block ends.
            Using New GatewayStandIn(h.Folder, 1, "modbus", "COM3")
                Dim messages = FormHarness.Answering(Sub() h.Click("btnScanAvailableCOM"))
                ' Scanning lists COM3 and copies it into PortNameTextBox, but does not open the
                ' port.
                Assert.Equal("Available COM Port:" & vbNewLine & "COM3", messages.Single().TrimEnd())
                Assert.Equal("COM3", h.Text("PortNameTextBox"))
                Assert.False(Port(h).IsOpen)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ConnectAndDisconnect_FollowTheChosenPortAndSettings()
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, 1, "modbus")
            ' Indexes 2, 2 and 1 must open the port at 19200 baud, even parity and two stop bits.
            CType(h.Item("cmbRS485BaudRate"), ComboBox).SelectedIndex = 2
            CType(h.Item("ParityComboBox"), ComboBox).SelectedIndex = 2
            CType(h.Item("cmbStopbits"), ComboBox).SelectedIndex = 1
            h.Connect("COM5")
            Assert.Equal(19200, Port(h).BaudRate)
            Assert.Equal(Parity.Even, Port(h).Parity)
            Assert.Equal(StopBits.Two, Port(h).StopBits)
            ' While the port is open, ConnectBut and the port name box are disabled and btnProgram
            ' is enabled.
            Assert.Equal("COM Open", CType(h.Item("StatusLabel1"), ToolStripItem).Text)
            Assert.False(CType(h.Item("ConnectBut"), Button).Enabled)
            Assert.True(CType(h.Item("btnProgram"), Button).Enabled)
            Assert.False(CType(h.Item("PortNameTextBox"), TextBox).Enabled)

            h.Click("DisconnectBut")
            Assert.False(Port(h).IsOpen)
            Assert.Equal("COM Closed", CType(h.Item("StatusLabel1"), ToolStripItem).Text)
            Assert.True(CType(h.Item("ConnectBut"), Button).Enabled)
            Assert.True(CType(h.Item("PortNameTextBox"), TextBox).Enabled)

            ' No COM7 exists in the working folder, so Connect shows one box, the port stays
            ' closed, and the buttons stay as they are when disconnected.
            h.Item("PortNameTextBox").Text = "COM7"
            Assert.Single(FormHarness.Answering(Sub() h.Click("ConnectBut")))
            Assert.False(Port(h).IsOpen)
            Assert.True(CType(h.Item("ConnectBut"), Button).Enabled)
            Assert.False(CType(h.Item("DisconnectBut"), Button).Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData("modbus", 2, "Modbus Address has found, it is 2", 0)>
    <InlineData("jbus", 3, "JBus Address has found, it is 3", 1)>
    Public Sub ScanAddress_FindsTheGatewaysAddressAndMode(mode As String, address As Integer, message As String, modeIndex As Integer)
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, address, mode)
            ' The mode combo starts on the other mode, so a pass proves the scan sets it from the
            ' gateway's answer.
            CType(h.Item("cmbCurrentModbusMode"), ComboBox).SelectedIndex = 1 - modeIndex
            h.Connect("COM5")
            ' The box names the found address and mode, and both fields take them.
            Assert.Equal({message}, FormHarness.Answering(Sub() h.Click("btnScanModbusID")))
            Assert.Equal(CStr(address), h.Text("txtCurrentModbusAddr"))
            Assert.Equal(modeIndex, h.Index("cmbCurrentModbusMode"))
        End Using
    End Sub

    <Fact>
    Public Sub ProgramConfig_SendsTheTablesAndTakesOnTheNewSettings()
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, 1, "modbus")
            ' Current line settings are even parity and two stop bits. The New fields set below
            ' are what Program Config sends.
            CType(h.Item("ParityComboBox"), ComboBox).SelectedIndex = 2
            CType(h.Item("cmbStopbits"), ComboBox).SelectedIndex = 1
            h.Connect("COM5")
            h.Item("txtNewModbusAddr").Text = "9"
            CType(h.Item("cmbRS485NewBaudRate"), ComboBox).SelectedIndex = 4
            CType(h.Item("cmbNewParityComboBox"), ComboBox).SelectedIndex = 0
            CType(h.Item("cmbNewStopbits"), ComboBox).SelectedIndex = 0
            ' JBus numbers the registers one lower: inputs 30022 and 30023, holdings 40022 and 40023.
            h.Choose("cmbNewModbusMode", 1)

            Assert.Equal({"Success!"}, FormHarness.Answering(Sub() h.Click("btnProgram")))

            ' On success the Current fields take the New values, and the open port switches to
            ' 38400 baud, no parity and one stop bit.
            Assert.Equal("9", h.Text("txtCurrentModbusAddr"))
            Assert.Equal(1, h.Index("cmbCurrentModbusMode"))
            Assert.Equal(4, h.Index("cmbRS485BaudRate"))
            Assert.Equal(0, h.Index("ParityComboBox"))
            Assert.Equal(0, h.Index("cmbStopbits"))
            Assert.True(Port(h).IsOpen)
            Assert.Equal(38400, Port(h).BaudRate)
            Assert.Equal(Parity.None, Port(h).Parity)
            Assert.Equal(StopBits.One, Port(h).StopBits)
            Assert.Contains("programmed: now address 9, JBus", gateway.Log())

            ' frames.bin in the working folder is read as consecutive 2048-byte frames, with frame
            ' n starting at byte n * 2048.
            Dim frames = File.ReadAllBytes(Path.Combine(h.Folder, "frames.bin"))
            Dim frame24 = frames.Skip(24 * 2048).Take(32).ToArray()
            ' New baud 4, CAN baud 3 << 3, new parity 0 << 6; new stop bit 0, JBus 1 << 1,
            ' RS232 2 << 6; new address 9; J1939 address 1; the NAME bytes.
            Assert.Equal(New Byte() {28, 130, 9, 1, 0, 0, 0, 0, 0, 0, 0, 0}, frame24.Take(12).ToArray())
            ' Inputs: 1 PF (&HE9), 2 PS (&H2E, &H30), 1 high part, 2 PGNs, 2 registers from 30022.
            Assert.Equal(New Byte() {1, 2, 1, 0, 2, 0, 2, 0, &H46, &H75}, frame24.Skip(12).Take(10).ToArray())
            ' Outputs: PDU1, so PS is the destination 45 for both rows: one PGN slot, 2 registers from 40022.
            Assert.Equal(New Byte() {1, 1, 1, 0, 1, 0, 2, 0, &H56, &H9C}, frame24.Skip(22).Take(10).ToArray())
            ' Input registers: data at byte 0 of slot 0 and byte 2 of slot 1; then unused ones.
            Assert.Equal(New Byte() {0, 0, 0, 0, 2, 0, 1, 0, &HFF, &HFF, 0, 0}, frames.Skip(12 * 2048).Take(12).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ProgramConfig_SendsTheOutputIdsAfterInputIdsThatFillFrame25()
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, 1, "modbus")
            h.Connect("COM5")
            ' CAN mode 2 selects the 29-bit tables for both grids.
            h.Choose("cmbCANMode", 2)
            ' 1006 input IDs that differ only in their high 13 bits: from byte 36 of frame 25, two
            ' bytes each, the last ends on byte 2047. The two output IDs must then open frame 26.
            Dim inputs = h.Table("inputData_CAN_29")
            ' Clearing first leaves exactly the 1006 rows added below, with k from 0 to 1005.
            inputs.Rows.Clear()
            For k = 0 To 1005
                inputs.Rows.Add(30001 + k, 2, k << 16, 100, 1)
            Next
            ' Output IDs &H1000 and &H1001 in the high part. No input row uses these values, since
            ' k stops at 1005.
            h.Table("outputData_CAN_29").Rows(0)(2) = &H1000 << 16
            h.Table("outputData_CAN_29").Rows(1)(2) = &H1001 << 16

            Assert.Equal({"Success!"}, FormHarness.Answering(Sub() h.Click("btnProgram")))

            Dim frames = File.ReadAllBytes(Path.Combine(h.Folder, "frames.bin"))
            ' The last four bytes of frame 25 hold the last two input IDs, low byte first: 1004 is
            ' &H3EC and 1005 is &H3ED.
            Assert.Equal(New Byte() {&HEC, 3, &HED, 3}, frames.Skip(25 * 2048 + 2044).Take(4).ToArray())
            ' Frame 26 must open with &H1000 and &H1001, also low byte first.
            Assert.Equal(New Byte() {0, &H10, 1, &H10}, frames.Skip(26 * 2048).Take(4).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ProgramConfig_WithNoGatewayAnswering_SaysTheCommandFailed()
        ' The gateway listens at address 7, and the program command is expected to get no answer.
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, 7, "modbus")
            h.Connect("COM5")
            h.ShowMapTab()
            Dim messages = FormHarness.Answering(Sub() h.Click("btnProgram2"))
            Assert.Equal({"Fail to send program command. Please check RS485 current address, Current Baudrate/Parity/StopBit/rs485Mode"}, messages)
            ' No "frame" line in the log means no table frame was sent after the failed command.
            Assert.DoesNotContain("frame", gateway.Log())
            ' The button is enabled again after the failure.
            Assert.True(CType(h.Item("btnProgram2"), Button).Enabled)
        End Using
    End Sub

End Class
