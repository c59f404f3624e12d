''' <summary>
''' The Registers Map tab: insert, remove, sort, de-highlight, the corrections made when a cell
''' edit ends, data errors, and the checks Program Config makes before it sends anything.
''' </summary>
Public Class RegisterMapTests

    ''' <summary>
    ''' Builds a harness and brings the Registers Map tab forward. The caller owns the harness, and
    ''' disposing it also deletes the working folder.
    ''' </summary>
    Private Shared Function OpenMapTab(Optional prepare As Action = Nothing) As FormHarness
        Dim h As New FormHarness(prepare)
        h.ShowMapTab()
        Return h
    End Function

    ''' <summary>
    ''' Clears any selection first, so at most one row ends up selected. A row of -1 leaves none
    ''' selected, which the Insert and Remove buttons refuse with a message.
    ''' </summary>
    Private Shared Sub SelectRow(h As FormHarness, gridName As String, row As Integer)
        Dim grid = h.Grid(gridName)
        grid.ClearSelection()
        If row >= 0 Then grid.Rows(row).Selected = True
    End Sub

    ''' <summary>
    ''' Reads column 0 in grid order, not table order. Rows.Count - 1 leaves out the grid's last
    ''' row, the empty one kept for new entries.
    ''' </summary>
    Private Shared Function Addresses(h As FormHarness, gridName As String) As Integer()
        Dim grid = h.Grid(gridName)
        Return Enumerable.Range(0, grid.Rows.Count - 1).Select(Function(i) CInt(grid.Rows(i).Cells(0).Value)).ToArray()
    End Function

    <Fact>
    Public Sub Insert_TakesTheAddressFromTheRowAboveAndRefusesWhereThereIsNoRoom()
        Using h = OpenMapTab()
            ' The texts of all boxes raised by the six clicks and the edit are collected in order.
            ' Each text is a refusal, and the clicks that are not refused insert the rows counted
            ' below.
            Dim answers = FormHarness.Answering(
                Sub()
                    SelectRow(h, "dgvInputTable", 1)
                    h.Click("btnInputInsert")
                    h.Edit("dgvInputTable", 1, 0, "30030")
                    SelectRow(h, "dgvInputTable", 1)
                    h.Click("btnInputInsert")
                    SelectRow(h, "dgvInputTable", 0)
                    h.Click("btnInputInsert")
                    SelectRow(h, "dgvInputTable", 0)
                    h.Click("btnInputInsert")
                    SelectRow(h, "dgvInputTable", -1)
                    h.Click("btnInputInsert")
                    SelectRow(h, "dgvOutputTable", 0)
                    h.Click("btnOutputInsert")
                End Sub)
            Assert.Equal({"Cannot insert because no room for this address", "Cannot insert before modbus or Jbus first register address",
                          "Please select one row firstly"}, answers)
            ' 30023 with 2 bytes is one register, so the new row before 30030 starts at 30024.
            Assert.Equal({30001, 30023, 30024, 30030}, Addresses(h, "dgvInputTable"))
            Assert.Equal(2, h.Grid("dgvInputTable").Rows(2).Cells(1).Value)
            ' Output row 0 held 40023, so inserting before it gives 40001. On the input side the
            ' same insert is refused once row 0 already holds 30001, the first address.
            Assert.Equal({40001, 40023, 40024}, Addresses(h, "dgvOutputTable"))
        End Using
    End Sub

    <Fact>
    Public Sub Remove_TakesTheSelectedRowAndAsksForOne()
        Using h = OpenMapTab()
            Dim answers = FormHarness.Answering(
                Sub()
                    SelectRow(h, "dgvInputTable", 0)
                    h.Click("btnInputRemove")
                    SelectRow(h, "dgvInputTable", -1)
                    h.Click("btnInputRemove")
                    ' After CAN mode 2 the output grid shows the CAN_29 table, so this remove and
                    ' the grid check below concern that table.
                    h.Choose("cmbCANMode", 2)
                    SelectRow(h, "dgvOutputTable", 0)
                    h.Click("btnOutputRemove")
                End Sub)
            Assert.Equal({"Please select one row firstly"}, answers)
            ' Read through DefaultView, which lists only current rows, so a row removed with
            ' Delete is not counted even while it stays in Rows.
            Assert.Equal({30024}, h.Table("inputData_J1939").DefaultView.Cast(Of DataRowView)().Select(Function(r) CInt(r(0))))
            Assert.Equal({40024}, Addresses(h, "dgvOutputTable"))
            h.Form.Close()
            ' The removal must survive Close: part 1 of the written file, the J1939 input table,
            ' holds only 30024.
            Dim saved = CType(FormHarness.ReadCfg(Path.Combine(h.Folder, "Garneza_Cur.cfg"))(1), DataTable)
            Assert.Equal({30024}, saved.DefaultView.Cast(Of DataRowView)().Select(Function(r) CInt(r(0))))
        End Using
    End Sub

    <Fact>
    Public Sub SortAndDeHighlight_OrderTheRowsAndClearTheColours()
        ' Row 0 is moved to 30100 before the window starts, so the grid opens out of address
        ' order.
        Using h = OpenMapTab(
            Sub()
                Dim parts = FormHarness.ReadCfg("Garneza_Cur.cfg")
                CType(parts(1), DataTable).Rows(0)(0) = 30100
                FormHarness.WriteCfg("Garneza_Cur.cfg", parts)
            End Sub)
            Assert.Equal({30100, 30024}, Addresses(h, "dgvInputTable"))
            ' The designer hides the Sort buttons; their handler is what sorts.
            h.Invoke("btnSortInput_Click", Nothing, EventArgs.Empty)
            Assert.Equal({30024, 30100}, Addresses(h, "dgvInputTable"))
            ' Colours are set straight on the cell styles. DeHighLight must return the cells of
            ' both grids to Color.Empty, the unset back colour.
            h.Grid("dgvInputTable").Rows(1).Cells(2).Style.BackColor = Color.Yellow
            h.Grid("dgvOutputTable").Rows(0).Cells(0).Style.BackColor = Color.Red
            h.Click("btnDeHighLight")
            Assert.Equal(Color.Empty, h.Grid("dgvInputTable").Rows(1).Cells(2).Style.BackColor)
            Assert.Equal(Color.Empty, h.Grid("dgvOutputTable").Rows(0).Cells(0).Style.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub CellEndEdit_CorrectsTheValueInEachCanMode()
        Using h = OpenMapTab()
            ' Eight edits give eight texts, in edit order. Each refused value is replaced as the
            ' asserts below show.
            Dim answers = FormHarness.Answering(
                Sub()
                    h.Edit("dgvInputTable", 0, 1, "3")
                    h.Edit("dgvInputTable", 0, 2, "59905")
                    h.Edit("dgvInputTable", 1, 0, "30020")
                    h.Edit("dgvOutputTable", 1, 3, "9")
                    h.Choose("cmbCANMode", 1)
                    h.Edit("dgvInputTable", 0, 2, "3000")
                    h.Edit("dgvOutputTable", 0, 0, "40030")
                    h.Choose("cmbCANMode", 2)
                    h.Edit("dgvInputTable", 1, 4, "9")
                    h.Edit("dgvOutputTable", 0, 1, "10")
                End Sub)
            Assert.Equal({"Length must be positive Even Number", "No this PGN for PDU Format 1 ", "Modbus/Jbus input register address is too small",
                          "Priority Max value is 7 ", "Range must be 0 to 2047 for CAN BUS 11 bits ID ", "Modbus/Jbus Holding register address is too big",
                          "CAN BUS Maximum data Length is 8, data posion is too big", "Length cannot be over 8"}, answers)
            Dim j1939In = h.Table("inputData_J1939")
            ' Length 3 becomes 4, and PGN 59905 (&HEA01) loses its low byte to become 59904
            ' (&HEA00).
            Assert.Equal({4, 59904}, {CInt(j1939In.Rows(0)(1)), CInt(j1939In.Rows(0)(2))})
            ' Above it: 30023 with 4 bytes, two registers.
            Assert.Equal(30025, j1939In.Rows(1)(0))
            ' Priority 9 is cut to 7. In CAN mode 1, ID 3000 is cut to 2047, the 11-bit limit
            ' named in the message.
            Assert.Equal(7, h.Table("outputData_J1939").Rows(1)(3))
            Assert.Equal(2047, h.Table("inputData_CAN_11").Rows(0)(2))
            ' Below the next row's 40024.
            Assert.Equal(40023, h.Table("outputData_CAN_11").Rows(0)(0))
            ' In CAN mode 2 the output length 10 is cut to 8.
            Assert.Equal(8, h.Table("outputData_CAN_29").Rows(0)(1))

            ' A length typed in a row with no address, under a row with none either: the row
            ' takes the first address of the mode.
            h.Choose("cmbCANMode", 0)
            ' Set on the table directly, so no CellEndEdit runs until the edit below.
            j1939In.Rows(0)(0) = DBNull.Value
            j1939In.Rows(1)(0) = DBNull.Value
            h.Edit("dgvInputTable", 1, 1, "6")
            Assert.Equal(30001, j1939In.Rows(1)(0))
            Assert.Equal(6, j1939In.Rows(1)(1))
        End Using
    End Sub

    <Fact>
    Public Sub Addresses_FollowTheRangeOfTheModbusMode()
        Using h = OpenMapTab()
            ' Address ranges follow cmbNewModbusMode: Modbus before the Choose, JBus after it.
            Dim answers = FormHarness.Answering(
                Sub()
                    h.Edit("dgvInputTable", 0, 0, "39150")
                    ' Choose also raises SelectionChangeCommitted, so the form's handlers run as
                    ' they would for a click in the list.
                    h.Choose("cmbNewModbusMode", 1)
                    SelectRow(h, "dgvInputTable", 0)
                    h.Click("btnInputInsert")
                    h.Edit("dgvInputTable", 1, 0, "39150")
                    h.Edit("dgvOutputTable", 0, 0, "49100")
                End Sub)
            Assert.Equal({"Modbus Input Registers address must be 30001 to 40000 but not 39101 to 39199",
                          "JBUS Input Registers address Cannot be 39100 to 39198, and cannot be minus and over 65535",
                          "JBUS Holding Registers address Cannot be 49100, and cannot be minus and over 65535"}, answers)
            ' Modbus: back to 30001; JBus: first register 0, then the next free address after it.
            Assert.Equal({0, 1, 30023}, Addresses(h, "dgvInputTable"))
            ' In JBus mode the refused holding address 49100 is replaced by 0.
            Assert.Equal(0, h.Grid("dgvOutputTable").Rows(0).Cells(0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub DataError_IsShownInAMessageBox()
        Using h = OpenMapTab()
            ' "abc" cannot be stored in the cell, so the grid raises DataError, and the form shows
            ' exactly one box for it.
            Dim answers = FormHarness.Answering(Sub() h.Edit("dgvOutputTable", 0, 2, "abc"))
            Assert.Single(answers)
            ' The table keeps the value it had before the edit.
            Assert.Equal(59694, h.Table("outputData_J1939").Rows(0)(2))
        End Using
    End Sub

End Class
