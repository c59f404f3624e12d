''' <summary>
''' The editing jobs of the window: J1939 NAME, field checks, CAN mode, Modbus mode and the
''' register map.
''' </summary>
Public Class EditingJobsTests

    <Fact>
    Public Sub Name_BytesAndFieldsFollowEachOther()
        Using h As New FormHarness()
            Dim answers = FormHarness.Answering(
                Sub()
                    ' Each refused entry adds one prompt to answers, so the three refusals here
                    ' line up with the three expected messages at the end. "A5 " is two valid hex
                    ' digits with a trailing space, and it is still refused.
                    Assert.False(h.Enter("txtName5", "1G"))
                    Assert.False(h.Enter("txtName5", "A5 "))
                    Assert.False(h.Enter("txtFunctionInstance", "32"))
                    Assert.True(h.Enter("txtName5", "0"))
                    Assert.True(h.Enter("txtName8", "E5"))
                    Assert.True(h.Enter("txtMfgCode", "1234"))
                    ' 2097151 is 21 one-bits, the widest identity the NAME holds.
                    Assert.True(h.Enter("txtIdentity", "2097151"))
                    Assert.True(h.Enter("txtName3", "A3"))
                    Assert.True(h.Enter("txtFunctionInstance", "17"))
                End Sub)
            ' Byte 8 = &HE5 = 1 110 0101: top bit 1 ticks the checkbox, the next three bits give
            ' industry group 6, and the low four bits give vehicle system instance 5.
            Assert.True(CType(h.Item("chkArbitraryAddrCapable"), CheckBox).Checked)
            Assert.Equal(6, h.Index("cmbIndustryGroup"))
            Assert.Equal(5, h.Index("cmbVehicleSystemInstance"))
            ' 1234 = &H9A << 3 Or 2: byte 4 is &H9A; byte 3 takes 2 in its top 3 bits.
            Assert.Equal("9A", h.Text("txtName4"))
            ' Bytes 1 and 2 hold the low 16 bits of the all-ones identity, so both read FF.
            Assert.Equal("FF", h.Text("txtName1"))
            Assert.Equal("FF", h.Text("txtName2"))
            ' Byte 3 = &HA3: manufacturer code low bits 5, identity bits 16 to 20 = 3.
            Assert.Equal("1237", h.Text("txtMfgCode"))
            Assert.Equal("262143", h.Text("txtIdentity"))
            ' Function instance 17 fills the top five bits (17 << 3 = &H88), and the earlier "0"
            ' left ECU instance 0 in the low three.
            Assert.Equal("88", h.Text("txtName5"))
            h.Choose("cmbVehicleSystemInstance", 9)
            h.Choose("cmbECUInstance", 3)
            CType(h.Item("chkArbitraryAddrCapable"), CheckBox).Checked = False
            ' With the checkbox cleared, byte 8 becomes 0 110 1001 = &H69 and byte 5 becomes 10001
            ' 011 = &H8B.
            Assert.Equal("69", h.Text("txtName8"))
            Assert.Equal("8B", h.Text("txtName5"))
            Assert.Equal({"You must type HEX byte", "You must type HEX byte", "Function Instance range: 0 to 31"}, answers)
        End Using
    End Sub

    <Fact>
    Public Sub FieldChecks_RefuseWhatIsOutOfRange()
        Using h As New FormHarness()
            Dim answers = FormHarness.Answering(
                Sub()
                    Assert.False(h.Enter("PortNameTextBox", "COMX"))
                    Assert.True(h.Enter("PortNameTextBox", "com12"))
                    ' 123456 gives the same 1 to 247 prompt as 250 while the current mode index is
                    ' 0.
                    Assert.False(h.Enter("txtCurrentModbusAddr", "250"))
                    Assert.False(h.Enter("txtCurrentModbusAddr", "123456"))
                    Assert.False(h.Enter("txtFunction", "1234567"))
                    Assert.False(h.Enter("txtNewModbusAddr", "0"))
                    Assert.False(h.Enter("txtJ1939Address", "254"))
                    Assert.True(h.Enter("txtJ1939Address", "253"))
                    ' Mode index 1 widens the slave range to 1 to 255, so 250 now passes and 256
                    ' gets the other prompt.
                    h.Choose("cmbCurrentModbusMode", 1)
                    Assert.True(h.Enter("txtCurrentModbusAddr", "250"))
                    Assert.False(h.Enter("txtCurrentModbusAddr", "256"))
                    Assert.True(h.Enter("txtCurrentModbusAddr", "9"))
                    Assert.True(h.Enter("txtNewModbusAddr", "1"))
                End Sub)
            Assert.Equal({"You must type in ""COM1-999""", "Slave address range: 1 to 247", "Slave address range: 1 to 247",
                          "Function range: 0 to 255", "Slave address range: 1 to 247",
                          "J1939 address range: 0 to 253", "Slave address range: 1 to 255"}, answers)
        End Using
    End Sub

    <Fact>
    Public Sub CanMode_SwitchesTheTablesAndTheJ1939Controls()
        Using h As New FormHarness()
            ' Endian is set to 1 first so that the final check can show mode 0 disabling it and
            ' resetting it to 0.
            h.Choose("cmbCANEndian", 1)
            h.Choose("cmbCANMode", 2)
            Assert.Same(h.Table("inputData_CAN_29"), h.Grid("dgvInputTable").DataSource)
            Assert.Same(h.Table("outputData_CAN_29"), h.Grid("dgvOutputTable").DataSource)
            Assert.False(CType(h.Item("txtName1"), Control).Enabled)
            Assert.False(CType(h.Item("txtJ1939Address"), Control).Enabled)
            Assert.True(CType(h.Item("cmbCANEndian"), Control).Enabled)
            h.Choose("cmbCANMode", 1)
            Assert.Same(h.Table("inputData_CAN_11"), h.Grid("dgvInputTable").DataSource)
            Assert.Same(h.Table("outputData_CAN_11"), h.Grid("dgvOutputTable").DataSource)
            h.Choose("cmbCANMode", 0)
            Assert.Same(h.Table("inputData_J1939"), h.Grid("dgvInputTable").DataSource)
            Assert.Same(h.Table("outputData_J1939"), h.Grid("dgvOutputTable").DataSource)
            Assert.True(CType(h.Item("chkArbitraryAddrCapable"), Control).Enabled)
            Assert.False(CType(h.Item("cmbCANEndian"), Control).Enabled)
            Assert.Equal(0, h.Index("cmbCANEndian"))
        End Using
    End Sub

    <Fact>
    Public Sub ModbusMode_RewritesTheAddressesOfAllSixTables()
        Using h As New FormHarness()
            Dim names = {"inputData_J1939", "inputData_CAN_11", "inputData_CAN_29", "outputData_J1939", "outputData_CAN_11", "outputData_CAN_29"}
            Dim before = names.Select(Function(n) CInt(h.Table(n).Rows(0)(0))).ToArray()
            ' Choosing the mode already in force changes nothing. A real rewrite would add one,
            ' turning 30001 into 1 + 30001 = 30002.
            h.Choose("cmbNewModbusMode", 0)
            Assert.Equal(before, names.Select(Function(n) CInt(h.Table(n).Rows(0)(0))))
            ' Leaving the mode unchecks the address, so 250 stays until the switch back to index
            ' 0.
            h.Item("txtNewModbusAddr").Text = "250"
            h.Choose("cmbNewModbusMode", 1)
            ' The second choice of the same index is a no-op, so every address drops by exactly
            ' one.
            h.Choose("cmbNewModbusMode", 1)
            Assert.Equal(before.Select(Function(a) a - 1), names.Select(Function(n) CInt(h.Table(n).Rows(0)(0))))
            ' Mod 10000 plus the base restores the original addresses, and the 250 left above is
            ' now reported and reset.
            Dim answers = FormHarness.Answering(Sub() h.Choose("cmbNewModbusMode", 0))
            Assert.Equal(before, names.Select(Function(n) CInt(h.Table(n).Rows(0)(0))))
            Assert.Equal({"Slave address range: 1 to 247"}, answers)
            Assert.Equal("247", h.Text("txtNewModbusAddr"))
            h.Choose("cmbNewModbusMode", 1)
            ' Val("-5") is below 1, so it is refused like 250.
            h.Item("txtNewModbusAddr").Text = "-5"
            Assert.Equal({"Slave address range: 1 to 247"}, FormHarness.Answering(Sub() h.Choose("cmbNewModbusMode", 0)))
            Assert.Equal("247", h.Text("txtNewModbusAddr"))

            For Each address In {"251", ""}
                ' Index 1 is chosen first so that choosing 0 is a real change and the check runs.
                ' Val("") is 0, so empty text is refused too.
                h.Choose("cmbCurrentModbusMode", 1)
                h.Item("txtCurrentModbusAddr").Text = address
                Assert.Equal({"Slave address range: 1 to 247"}, FormHarness.Answering(Sub() h.Choose("cmbCurrentModbusMode", 0)))
                Assert.Equal("247", h.Text("txtCurrentModbusAddr"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ModbusMode_OfAnOpenedFileKeepsItsAddresses()
        Using h As New FormHarness()
            Dim saved = Path.Combine(h.Folder, "jbus.cfg")
            h.Choose("cmbNewModbusMode", 1)
            ' Both the save and the open dialog are answered with the same path in the harness
            ' folder.
            FormHarness.Answering(Sub() h.Click("SaveASToolStripMenuItem"), FormHarness.FileAnswer(saved))
            ' Switching to 0 rewrites the rows in memory before the file is opened again.
            h.Choose("cmbNewModbusMode", 0)
            FormHarness.Answering(Sub() h.Click("OpenToolStripMenuItem"), FormHarness.FileAnswer(saved))
            ' Opening the file sets the index back to 1 without the handler subtracting one, so
            ' the addresses keep their 30000 and 40000 prefixes.
            Assert.Equal(1, h.Index("cmbNewModbusMode"))
            Assert.Equal(30022, h.Table("inputData_J1939").Rows(0)(0))
            Assert.Equal(40022, h.Table("outputData_CAN_29").Rows(0)(0))
        End Using
    End Sub

End Class
