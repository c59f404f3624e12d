''' <summary>
''' The checks Program Config makes before it sends anything to the gateway: highlighted cells
''' and refusals, each with its message, with the gateway stand-in on the line.
''' </summary>
Public Class ProgramChecksTests

    ''' <summary>Clicks Program Config on the Registers Map tab; returns the first line of each message.</summary>
    Private Shared Function Program(h As FormHarness) As String()
        Return FormHarness.Answering(Sub() h.Click("btnProgram2")).Select(Function(m) m.Split(ControlChars.Cr, ControlChars.Lf)(0)).ToArray()
    End Function

    Private Shared Function Colour(h As FormHarness, gridName As String, row As Integer, column As Integer) As Color
        Return h.Grid(gridName).Rows(row).Cells(column).Style.BackColor
    End Function

    ''' <summary>Overwrites the first rows of a table and adds the rest.</summary>
    Private Shared Sub Fill(table As DataTable, ParamArray rows As Object()())
        For i = 0 To rows.Length - 1
            If i < table.Rows.Count Then table.Rows(i).ItemArray = rows(i) Else table.Rows.Add(rows(i))
        Next
    End Sub

    <Fact>
    Public Sub Checks_HighlightEmptyOverlappingOutOfRangeAndSharedCells()
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, 1, "modbus")
            h.Connect("COM5")
            h.ShowMapTab()
            h.Table("inputData_J1939").Rows(0)(3) = DBNull.Value
            Assert.Equal({"Please check Red Cells which need data."}, Program(h))
            Assert.Equal(Color.Red, Colour(h, "dgvInputTable", 0, 3))

            h.Table("inputData_J1939").Rows(0)(3) = 45
            h.Click("btnDeHighLight")
            ' 4 bytes at 30023 run into 30024; 42100 is more than 2048 past 40023.
            h.Table("inputData_J1939").Rows(0)(1) = 4
            h.Table("outputData_J1939").Rows(1)(0) = 42100
            Assert.Equal({"Please check Yellow Cells which have modbus/Jbus registers address overlapped.",
                          "Please check Green Cells which have modbus/Jbus registers address range over 2048 from first address."}, Program(h))
            Assert.Equal(Color.Yellow, Colour(h, "dgvInputTable", 1, 0))
            Assert.Equal(Color.LightGreen, Colour(h, "dgvOutputTable", 1, 0))

            h.Choose("cmbCANMode", 1)
            h.Table("outputData_CAN_11").Rows(1)(2) = 316
            Assert.Equal({"Please check Yellow color Cells which have the same CAN ID for both input registers and holding registers map table"}, Program(h))
            Assert.Equal(Color.Yellow, Colour(h, "dgvOutputTable", 1, 2))
            Assert.Equal(Color.Yellow, Colour(h, "dgvInputTable", 1, 2))
            Assert.DoesNotContain("write", gateway.Log())
            Assert.True(CType(h.Item("btnProgram2"), Button).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Checks_RefuseTooManyIdsBytesOrRegisters()
        Using h As New FormHarness(), gateway As New GatewayStandIn(Environment.CurrentDirectory, 1, "modbus")
            h.Connect("COM5")
            h.ShowMapTab()
            ' 13 IDs with 13 different values in each of PS, PF and the high 13 bits: 13 ^ 3 = 2197 slots.
            h.Choose("cmbCANMode", 2)
            Fill(h.Table("inputData_CAN_29"), Enumerable.Range(1, 13).Select(Function(k) New Object() {30000 + k, 2, k << 16 Or k << 8 Or k, 100, 1}).ToArray())
            Assert.Equal({"Too many PGN/CAN ID for inputs Table"}, Program(h))

            ' Four PGNs whose data ends at byte 1786 each: the fourth would start at 5358.
            h.Choose("cmbCANMode", 0)
            Fill(h.Table("inputData_J1939"), Enumerable.Range(1, 4).Select(Function(k) New Object() {30000 + k, 2, &HFF00 + k, 45, 100, 1785}).ToArray())
            Assert.Equal({"Too many bytes needed for received PGN/CAN ID data, maximum 4096 bytes "}, Program(h))

            ' 30001 to 32048 is 2048 registers, inside the range check but one past the table.
            Fill(h.Table("inputData_J1939"), Enumerable.Range(1, 4).Select(Function(k) New Object() {If(k = 4, 32048, 30000 + k), 2, &HFF00 + k, 45, 100, 1}).ToArray())
            Assert.Equal({"Too big Input Registers range, maximum 2048"}, Program(h))
            Assert.DoesNotContain("write", gateway.Log())
        End Using
    End Sub

End Class
