' Checks and completes the output mapping grid each time a cell edit ends. It works against one of
' three tables chosen by cmbCANMode: index 0 uses outputData_J1939, index 1 uses
' outputData_CAN_11, and any other index uses outputData_CAN_29. The handler first tries to read
' the edited value back from that table as an Int32. If that read throws, the Catch block either
' checks the value from the grid cell or writes default values into a row the table already holds,
' and then returns. If the read succeeds, a Select Case on mode and column clamps the value to the
' column's range and writes it back to the table. Column 0 holds a register address: each row's
' address must be at least the previous row's address plus half its length and below the next
' row's address, and several paths fill a missing address the same way.
Imports System.Math

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid row and column indexes from e are used directly as indexes into the data tables, so the
    ''' handler relies on grid row i showing table row i and on the grid having the table's column
    ''' order. The only state kept between edits is what is stored in the tables and grid cells;
    ''' every decision is rebuilt from the neighbouring rows each time. Before the Select Case,
    ''' column 0 is treated as the address and column 1 as the length, in all three modes.
    ''' </summary>
    Private Sub dgvOutputTable_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvOutputTable.CellEndEdit
        ' The fallback address for row 0 and for any row whose predecessor has no usable address:
        ' 40001 when cmbNewModbusMode is at index 0 (Modbus), 0 for any other index (JBUS). IIf
        ' returns Object, so the result is converted to Integer when it is assigned.
        Dim defaultStartAddress As Integer = IIf(cmbNewModbusMode.SelectedIndex = 0, 40001, 0)
        ' After the first Try this holds the edited cell's value for every column, whether it is a
        ' length, an identifier, a priority or an address; only in column 0 is it really an
        ' address. Inside the Catch block it is reused for the previous row's address.
        Dim lastAddress As Integer
        ' The previous row's column 1 value, with 2 standing in when that cell is not an Int32.
        ' The next free address is lastAddress + lastLength \ 2, and integer division binds
        ' tighter than addition. Example: 40001 + 6 \ 2 = 40004, and with the default length of 2
        ' the result is simply lastAddress + 1.
        Dim lastLength As Integer

        ' Data Validation, according to the Modbus Specification
        ' A full data validation can ensure the reliable communication
        ' J1939  
        ' CAN 11 Bits
        ' CAN 29 Bits
        Try
            ' Mode index 0 reads the J1939 table, index 1 reads the 11-bit table, and anything
            ' else reads the 29-bit table; this three-way choice is repeated in every branch
            ' below. An empty cell (DBNull), a non-numeric value, or a row index past the table's
            ' rows makes the conversion or the row lookup throw, and that sends control into the
            ' Catch block.
            If cmbCANMode.SelectedIndex = 0 Then
                lastAddress = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex))
            ElseIf cmbCANMode.SelectedIndex = 1 Then
                lastAddress = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex))
            Else
                lastAddress = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex))
            End If
        Catch readError As Exception

            ' This block handles values that could not be read from the table. It is split first
            ' by column (0, 1 or 2, the rest), then by whether the edit is on the grid's last row,
            ' then by mode. Rows past the end of the table are checked through the grid cell. Rows
            ' the table already holds mostly get default values written straight into the table.
            If e.ColumnIndex = 0 Then
                'start address
                If e.RowIndex = 0 Then 'address of first row

                    Dim rowcount As Integer = dgvOutputTable.Rows.Count
                    Dim tempaddress As Integer
                    Try
                        ' Row 0 is read from the grid cell, since the table read failed. A value
                        ' that CInt cannot convert ends the handler with no message, and the typed
                        ' text stays in the cell.
                        tempaddress = CInt(dgvOutputTable.Rows(0).Cells(0).Value) 'it may HAVE INPUT ERROR
                    Catch eee As Exception
                        Exit Sub
                    End Try

                    ' Modbus mode accepts 40001 to 50000 except 49101. Example: 39999 or 50001
                    ' shows the message and the grid cell becomes 40001, while 40001 and 50000
                    ' pass unchanged.
                    If cmbNewModbusMode.SelectedIndex = 0 Then 'Modbus
                        If tempaddress < 40001 OrElse tempaddress > 50000 OrElse tempaddress = 49101 Then
                            MsgBox("Modbus Holding Registers address must be 40001 to 50000 but not 49101")
                            dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 40001
                        End If 'end of 40001
                    Else 'JBUS
                        ' JBUS mode rejects 49100, negatives and values above 65535, and replaces
                        ' them with 0. So 65536 becomes 0, while 65535, 0 and 49101 are kept.
                        If tempaddress = 49100 OrElse tempaddress < 0 OrElse tempaddress > 65535 Then
                            MsgBox("JBUS Holding Registers address Cannot be 49100, and cannot be minus and over 65535")
                            dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                        End If 'end of case of jbus
                    End If

                Else 'start address of all other rows.   
                    ' For any row after the first, the allowed address depends on the row above.
                    ' That row's address and length are read from the table before the edited
                    ' value is looked at.
                    Try
                        If cmbCANMode.SelectedIndex = 0 Then
                            lastAddress = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                        ElseIf cmbCANMode.SelectedIndex = 1 Then
                            lastAddress = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                        Else
                            lastAddress = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                        End If
                    Catch er As Exception
                        ' When the previous address is empty or not numeric, the start address
                        ' stands in. A row under an empty row is then measured from 40001 in
                        ' Modbus mode or 0 in JBUS mode.
                        lastAddress = defaultStartAddress
                    End Try

                    'data length
                    If cmbCANMode.SelectedIndex = 0 Then
                        ' Only a value stored as Int32 counts as a filled length; DBNull or any
                        ' other runtime type falls back to 2, which adds one register. The row
                        ' e.RowIndex - 1 is read here without a Try, because the table read just
                        ' above already reached it.
                        If outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                            lastLength = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                        Else lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but it should not happen.    
                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        If outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                            lastLength = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                        Else lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but it should not happen.  
                        End If
                    Else
                        If outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                            lastLength = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))

                        Else lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but it should not happen.    
                        End If
                    End If
                    'now begin to calculate modbus last address
                    If e.RowIndex = dgvOutputTable.Rows.Count - 1 Then ' last row of the grid
                        ' This is the grid's last row in J1939 mode. When the edited row index is
                        ' at or past the table's row count, the row exists only in the grid, so
                        ' the typed address is read from the grid cell and any correction is
                        ' written back there.
                        If cmbCANMode.SelectedIndex = 0 Then
                            If e.RowIndex >= outputData_J1939.Rows.Count Then
                                Dim tempAddress As Integer
                                Try
                                    ' A grid value that does not convert ends the handler
                                    ' silently. A value that converts to 0 skips both branches
                                    ' below, because each of them tests tempAddress <> 0.
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'input entered Address
                                Catch ee As Exception
                                    Exit Sub
                                End Try

                                ' Validity test per mode. Modbus accepts 40001 to 50000 except
                                ' 49101. JBUS rejects 49100, negatives and anything over 65535.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (tempAddress < 40001 OrElse tempAddress > 50000 OrElse tempAddress = 49101)) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso (tempAddress = 49100 OrElse tempAddress < 0 OrElse tempAddress > 65535)) Then
                                    'not valid address to be imported

                                    If tempAddress <> 0 Then
                                        ' An out-of-range address is replaced by the next free
                                        ' slot after the previous row. Example: with 40010 above
                                        ' and a length of 4, a typed 39000 becomes 40010 + 2 =
                                        ' 40012. A typed 0 is never replaced, in either mode.
                                        dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else 'this is valid address range to be imported
                                    ' Once in range, the address must still leave room for the
                                    ' previous row's registers. The kept value goes back into the
                                    ' same grid cell.
                                    If tempAddress <> 0 Then
                                        ' Example: with 40010 and length 4 above, 40012 and
                                        ' anything higher (up to the range limit) is kept. A typed
                                        ' 40011 is below the next free slot, so it is raised to
                                        ' 40012 with a message.
                                        If tempAddress >= lastAddress + lastLength \ 2 Then  'the last row now next address
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = tempAddress
                                        Else 'the last row but the address input is too small
                                            MsgBox("Modbus/Jbus Holding registers address is too small")
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            Else
                                ' This row already exists in the J1939 table but its address is
                                ' empty. Columns 1 onward are scanned, and the first one holding
                                ' an Int32 shows the row has data, so column 0 gets the next free
                                ' address. A row with no Int32 anywhere is left without an
                                ' address. The loop bound comes from the grid, so it assumes the
                                ' grid and table have the same columns.
                                For j = 1 To dgvOutputTable.Columns.Count - 1
                                    If outputData_J1939.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                        Exit For
                                    End If
                                Next
                            End If

                        ElseIf cmbCANMode.SelectedIndex = 1 Then
                            ' This is the same last-row handling for the 11-bit CAN table. A row
                            ' past the table's end is checked through the grid using the same
                            ' Modbus and JBUS ranges and the same lower limit taken from the row
                            ' above.
                            If e.RowIndex >= outputData_CAN_11.Rows.Count Then
                                Dim tempAddress As Integer
                                Try
                                    ' As in the J1939 branch, an entry that does not convert ends
                                    ' the handler with no change and no message.
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'input entered Address
                                Catch ee As Exception
                                    Exit Sub
                                End Try

                                ' Both modes are tested in one expression, but the JBUS half
                                ' applies only when cmbNewModbusMode is exactly 1. A mode index
                                ' other than 0 or 1 therefore marks no address as out of range
                                ' here, although the If/Else above treats any non-zero index as
                                ' JBUS.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (tempAddress < 40001 OrElse tempAddress > 50000 OrElse tempAddress = 49101)) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso (tempAddress = 49100 OrElse tempAddress < 0 OrElse tempAddress > 65535)) Then
                                    'not valid address to be imported
                                    If tempAddress <> 0 Then
                                        ' An out-of-range entry is overwritten in the grid with
                                        ' the previous address plus half the previous length. If
                                        ' the previous row had no usable address, this is counted
                                        ' from the start address.
                                        dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If

                                Else 'this is valid address range to be imported
                                    If tempAddress <> 0 Then
                                        ' Example: with 40020 and a length of 8 above, the lowest
                                        ' accepted address is 40024. A typed 40023 shows the
                                        ' message and becomes 40024, and 40030 is kept as typed.
                                        If tempAddress >= lastAddress + lastLength \ 2 Then  'the last row now next address
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = tempAddress
                                        Else 'the last row but the address input is too small
                                            MsgBox("Modbus/Jbus Holding registers address is too small")
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            Else
                                ' This 11-bit row already has a table row. The first Int32 found
                                ' in columns 1 onward shows there is data, and the address is
                                ' filled with the next free slot. Exit For makes sure this happens
                                ' only once per edit.
                                For j = 1 To dgvOutputTable.Columns.Count - 1
                                    If outputData_CAN_11.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                        outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            ' This is the 29-bit version of the last-row address check. The table
                            ' differs, but the ranges, the handling of 0 and the lower limit from
                            ' the row above are the same as for the other two tables.
                            If e.RowIndex >= outputData_CAN_29.Rows.Count Then
                                Dim tempAddress As Integer
                                Try
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'input entered Address
                                Catch ee As Exception
                                    Exit Sub
                                End Try

                                ' Example of the mode-dependent exclusions: in Modbus mode 49101
                                ' fails and 49100 passes, while in JBUS mode 49100 fails and 49101
                                ' passes. A failed value is replaced only when it is not 0.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (tempAddress < 40001 OrElse tempAddress > 50000 OrElse tempAddress = 49101)) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso (tempAddress = 49100 OrElse tempAddress < 0 OrElse tempAddress > 65535)) Then
                                    'not valid address to be imported
                                    If tempAddress <> 0 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If

                                Else 'this is valid address range to be imported
                                    ' A 0 is skipped here as well. Any other in-range value below
                                    ' the previous row's end is raised to that end, and only in
                                    ' that case is the "too small" message shown.
                                    If tempAddress <> 0 Then
                                        If tempAddress >= lastAddress + lastLength \ 2 Then  'the last row now next address
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = tempAddress
                                        Else 'the last row but the address input is too small
                                            MsgBox("Modbus/Jbus Holding registers address is too small")
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            Else
                                ' This scans the existing 29-bit row for data. Without an Int32 in
                                ' any column from 1 on, the address stays empty, so blank rows do
                                ' not claim register space.
                                For j = 1 To dgvOutputTable.Columns.Count - 1
                                    If outputData_CAN_29.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                        outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                        Exit For
                                    End If
                                Next
                            End If
                        End If


                    Else 'below not dealing about the last row of the grid   
                        'save the modbus address value automatically
                        'below is normal process

                        If cmbCANMode.SelectedIndex = 0 Then
                            ' This branch covers rows above the grid's last row. A row the J1939
                            ' table does not have yet is checked from the grid exactly as in the
                            ' last-row branch.
                            If e.RowIndex >= outputData_J1939.Rows.Count Then
                                Dim tempAddress As Integer
                                Try
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'input entered Address
                                Catch ee As Exception
                                    Exit Sub
                                End Try

                                ' The same combined range test as above. Here too, a JBUS address
                                ' is only checked when the mode index is exactly 1.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (tempAddress < 40001 OrElse tempAddress > 50000 OrElse tempAddress = 49101)) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso (tempAddress = 49100 OrElse tempAddress < 0 OrElse tempAddress > 65535)) Then
                                    'not valid address to be imported
                                    If tempAddress <> 0 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If

                                Else 'this is valid address range to be imported
                                    ' An address in range is compared with the previous row's end.
                                    ' Example: previous 40001 with length 2 gives a lowest value
                                    ' of 40002, so 40001 is raised and 40002 is kept.
                                    If tempAddress <> 0 Then
                                        If tempAddress >= lastAddress + lastLength \ 2 Then
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = tempAddress
                                        Else 'this address is too small 
                                            MsgBox("Modbus/Jbus Holding registers address is too small")
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            Else 'INSERT
                                ' A row already in the J1939 table gets the next free address with
                                ' no check for data in the row. The last-row branch only fills the
                                ' address after finding an Int32 in the row.
                                outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                            End If
                        ElseIf cmbCANMode.SelectedIndex = 1 Then
                            ' This is the 11-bit table's version for rows above the last. Rows
                            ' past the table's end are checked from the grid, and existing rows
                            ' are filled from the row above.
                            If e.RowIndex >= outputData_CAN_11.Rows.Count Then
                                Dim tempAddress As Integer
                                Try
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'input entered Address
                                Catch ee As Exception
                                    Exit Sub
                                End Try

                                ' The range test from the other branches, repeated for the 11-bit
                                ' table. 0 remains exempt from replacement.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (tempAddress < 40001 OrElse tempAddress > 50000 OrElse tempAddress = 49101)) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso (tempAddress = 49100 OrElse tempAddress < 0 OrElse tempAddress > 65535)) Then
                                    'not valid address to be imported
                                    If tempAddress <> 0 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If

                                Else 'this is valid address range to be imported
                                    If tempAddress <> 0 Then
                                        If tempAddress >= lastAddress + lastLength \ 2 Then
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = tempAddress
                                        Else 'this address is too small 
                                            MsgBox("Modbus/Jbus Holding registers address is too small")
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            Else 'INSERT
                                ' An existing 11-bit row takes the next free address directly,
                                ' whatever its other columns hold.
                                outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                            End If
                        Else
                            ' This is the 29-bit table's version for rows above the last. The
                            ' tests and corrections match the J1939 and 11-bit branches above.
                            If e.RowIndex >= outputData_CAN_29.Rows.Count Then
                                Dim tempAddress As Integer
                                Try
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'input entered Address
                                Catch ee As Exception
                                    Exit Sub
                                End Try

                                ' Out-of-range values other than 0 are replaced with the previous
                                ' row's address plus half its length.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (tempAddress < 40001 OrElse tempAddress > 50000 OrElse tempAddress = 49101)) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso (tempAddress = 49100 OrElse tempAddress < 0 OrElse tempAddress > 65535)) Then
                                    'not valid address to be imported
                                    If tempAddress <> 0 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If

                                Else 'this is valid address range to be imported
                                    If tempAddress <> 0 Then
                                        If tempAddress >= lastAddress + lastLength \ 2 Then
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = tempAddress
                                        Else 'this address is too small 
                                            MsgBox("Modbus/Jbus Holding registers address is too small")
                                            dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            Else 'INSERT
                                ' An existing 29-bit row gets the next free address directly.
                                ' Example: previous 40100 with length 10 gives 40105.
                                outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                            End If
                        End If
                    End If 'end of not last row. 
                End If 'rowindex=0?
            ElseIf e.ColumnIndex = 1 OrElse e.ColumnIndex = 2 Then
                'data length or ID
                If e.RowIndex = dgvOutputTable.Rows.Count - 1 Then
                    'last row here, need make sure the new added as the next address or keep user's assign (user input must be larger than last address)
                    If cmbCANMode.SelectedIndex = 0 Then
                        ' This handles the length or identifier column on the grid's last row in
                        ' J1939 mode. For a row not yet in the table, the previous row's address
                        ' and length are gathered first. They are needed at the end of this branch
                        ' if the row's address cell turns out to be empty.
                        If e.RowIndex >= outputData_J1939.Rows.Count Then
                            ' The e.RowIndex >= 1 test comes first and AndAlso short-circuits, so
                            ' row 0 never reads row -1 and instead takes the start address from
                            ' the final Else. A previous address that is not an Int32 also falls
                            ' back to the start address.
                            If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            ' A previous length that is not an Int32 counts as 2. Row 0 also uses
                            ' 2, so its next free slot is start + 1.
                            If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                ' The edited value is read from the grid, because the table read
                                ' failed. A non-numeric entry ends the handler with no message.
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            If e.ColumnIndex = 1 Then 'length
                                ' J1939 lengths are capped at 1786, written as 0 + 1786. The grid
                                ' cell is changed before the message box appears.
                                If temp > 0 + 1786 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0 + 1786
                                    MsgBox("Length cannot be over 1786")
                                ElseIf temp Mod 2 <> 0 OrElse temp <= 0 Then
                                    ' Odd or non-positive lengths become Max(temp + 1, 2). So 5
                                    ' becomes 6 and 1785 becomes 1786, while 0, -3 and -4 become 2
                                    ' because temp + 1 is at most 1 for them. No Abs is applied
                                    ' here, so -5 ends at 2, while the Select Case path turns -5
                                    ' into 4.
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                    MsgBox("Length must be even number")
                                End If
                            End If

                            ' In J1939 mode column 2 holds the PGN. The checks below use the same
                            ' temp value that was read from the grid.
                            If e.ColumnIndex = 2 Then
                                'pgn range from 0 to 262143 and there are certain restriction
                                If temp < 0 Then
                                    MsgBox("PGN must be positive Number")
                                    ' A negative PGN is made positive by negation, so -300 becomes
                                    ' 300. Values of 262144 and above are set to 262143 instead.
                                    temp = -temp
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                ElseIf temp >= 262144 Then

                                    MsgBox("Maximum PGN is 262143 ")
                                    temp = 262143
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                End If

                                ' PF takes bits 8 to 15 of the PGN through the mask &HFF00; bits
                                ' 16 and 17 are not part of it. Example: 0x1EA05 gives a PF of
                                ' 0xEA00.
                                Dim PF As Integer = temp And &HFF00

                                ' A PF below 0xF000 is treated as PDU Format 1. Masking with
                                ' &H3FF00 keeps bits 8 to 17 and clears bits 0 to 7, so 0xEA05
                                ' (59909) becomes 0xEA00 (59904), and the message appears because
                                ' the value changed. A PF of 0xF000 or more, as in 0xFECA, leaves
                                ' the PGN as typed.
                                If PF < &HF000 Then
                                    If temp <> (temp And &H3FF00) Then
                                        MsgBox("No this PGN for PDU Format 1 ")
                                    End If
                                    ' The cell is rewritten even when the mask changed nothing. In
                                    ' that case the value is the same and no message was shown.
                                    temp = temp And &H3FF00
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp

                                End If


                            End If

                            Dim tempAddress As Integer
                            Try
                                ' Last, the row's address cell is read from the grid. If it does
                                ' not convert, it is filled with the previous address plus half
                                ' the previous length. So typing a length or PGN into a fresh row
                                ' under 40001 with length 6 gives it the address 40004.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try


                        Else 'below insert case

                            ' The row already exists in the J1939 table. All columns from 0 are
                            ' scanned, and if any holds an Int32 the edited cell is set to 2. The
                            ' same 2 is written whether column 1 or column 2 was edited, and a row
                            ' with no Int32 at all stays empty.
                            For j = 0 To dgvOutputTable.Columns.Count - 1 'just to check if any value is entered, otherwise it is empty, no data to check
                                If outputData_J1939.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 2 'set default data length 2 
                                    Exit For 'once value found in this row, quit for
                                End If
                            Next
                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        ' This is the 11-bit CAN version for the grid's last row when the row is
                        ' not in the table yet. The previous address and length are collected
                        ' exactly as for J1939.
                        If e.RowIndex >= outputData_CAN_11.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            ' A missing or non-Int32 previous length counts as 2, so the address
                            ' fill at the end of this branch adds one register.
                            If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                ' The grid value is read once here and reused by both the length
                                ' check and the identifier check that follow.
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            ' CAN lengths are capped at 8 instead of 1786. The even-number rule is
                            ' the same Max(temp + 1, 2), so 3 becomes 4, 7 becomes 8, and 0 or -1
                            ' become 2.
                            If e.ColumnIndex = 1 Then 'CAN 
                                If temp > 8 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be over 8")
                                ElseIf temp Mod 2 <> 0 OrElse temp <= 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                    MsgBox("Length must be even number")
                                End If
                            End If

                            ' 11-bit identifiers are clamped to 0 to 2047: 3000 becomes 2047 and
                            ' -5 becomes 0. The J1939 PGN check negates negatives instead of
                            ' clamping them.
                            If e.ColumnIndex = 2 Then
                                '11 bits CAN ID range from 0 to 2047
                                If temp > 2047 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 2047
                                    MsgBox("11 Bits CAN ID cannot be over 2047")
                                ElseIf temp < 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("11 Bits CAN ID cannot be minus number")
                                End If

                            End If

                            Dim tempAddress As Integer
                            Try
                                ' As in the J1939 branch, an address cell that does not convert
                                ' gets the next free address, and the handler returns.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'below insert case
                            ' The row already exists in the 11-bit table. Any Int32 in the row
                            ' leads to the edited cell being set to 2, and an all-empty row is
                            ' left alone.
                            For j = 0 To dgvOutputTable.Columns.Count - 1 'just to check if any value is entered, otherwise it is empty, no data to check
                                If outputData_CAN_11.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 2 'set default data length 2 
                                    Exit For 'once value found in this row, quit for
                                End If
                            Next

                        End If
                    Else 'Cmbcanmode.selectedindex = 2
                        ' This is the 29-bit version for the last grid row when the row is not yet
                        ' in the table. It gathers the same neighbour values as the other two
                        ' modes.
                        If e.RowIndex >= outputData_CAN_29.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            ' The length rules match the 11-bit table: at most 8 and even, with at
                            ' least 2.
                            If e.ColumnIndex = 1 Then 'CAN 
                                If temp > 8 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be over 8")
                                ElseIf temp Mod 2 <> 0 OrElse temp <= 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                    MsgBox("Length must be even number")
                                End If
                            End If

                            ' &H1FFFFFFF is 536870911, the largest value 29 bits can hold. Larger
                            ' entries are set to it and negatives are set to 0.
                            If e.ColumnIndex = 2 Then
                                '29 bits CAN ID range from 0 to 536870911
                                If temp > &H1FFFFFFF Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = &H1FFFFFFF
                                    MsgBox("29 Bits CAN ID cannot be over 536870911")
                                ElseIf temp < 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("29 Bits CAN ID cannot be minus number")
                                End If

                            End If

                            Dim tempAddress As Integer
                            Try
                                ' An address cell that does not convert is filled from the row
                                ' above, and the handler ends.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'below insert case

                            ' The row already exists in the 29-bit table: the edited cell becomes
                            ' 2 as soon as any column holds an Int32.
                            For j = 0 To dgvOutputTable.Columns.Count - 1 'just to check if any value is entered, otherwise it is empty, no data to check
                                If outputData_CAN_29.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 2 'set default data length 2 
                                    Exit For 'once value found in this row, quit for
                                End If
                            Next

                        End If
                    End If 'end of cmbCANMode.selectedindex
                Else 'NOT LAST ROW
                    ' This handles the length or identifier column in rows above the grid's last
                    ' row. A row the table does not have goes through the same grid-side checks as
                    ' in the last-row branch.
                    If cmbCANMode.SelectedIndex = 0 Then
                        If e.RowIndex >= outputData_J1939.Rows.Count Then
                            ' The previous address is taken only when it is stored as an Int32.
                            ' Otherwise, and for row 0, the start address is used.
                            If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            ' J1939 length in a row above the last: at most 1786, and odd or
                            ' non-positive values become Max(temp + 1, 2). Example: 9 becomes 10.
                            If e.ColumnIndex = 1 Then 'length
                                If temp > 0 + 1786 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0 + 1786
                                    MsgBox("Length cannot be over 1786")
                                ElseIf temp Mod 2 <> 0 OrElse temp <= 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                    MsgBox("Length must be even number")
                                End If
                            End If

                            ' The PGN checks repeat the last-row version: negatives are negated
                            ' and values of 262144 or more become 262143 before the PF test.
                            If e.ColumnIndex = 2 Then
                                'pgn range from 0 to 262143 and there are certain restriction
                                If temp < 0 Then
                                    MsgBox("PGN must be positive Number")
                                    temp = -temp
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                ElseIf temp >= 262144 Then

                                    MsgBox("Maximum PGN is 262143 ")
                                    temp = 262143
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                End If

                                Dim PF As Integer = temp And &HFF00

                                ' Example: 0x00E8FF has a PF of 0xE800, below 0xF000, so it
                                ' becomes 0x00E800 and the message appears. 0x00F004 has a PF of
                                ' 0xF000 and is kept.
                                If PF < &HF000 Then
                                    If temp <> (temp And &H3FF00) Then
                                        MsgBox("No this PGN for PDU Format 1 ")
                                    End If
                                    temp = temp And &H3FF00
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp

                                End If

                            End If

                            Dim tempAddress As Integer
                            Try
                                ' If the row's address cell does not convert, it receives the
                                ' previous address plus half the previous length before the
                                ' handler returns.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'INSERT
                            ' A row the J1939 table already holds gets 2 in the edited column
                            ' directly. This branch skips the data scan used for the last row.
                            outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 2 'set default data length 2 
                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        ' This is the 11-bit table's version for rows above the last. Rows not yet
                        ' in the table are checked from the grid, and existing rows receive 2.
                        If e.RowIndex >= outputData_CAN_11.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            ' The length is capped at 8 and must be even and at least 2, as in the
                            ' last-row branch.
                            If e.ColumnIndex = 1 Then 'CAN 
                                If temp > 8 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be over 8")
                                ElseIf temp Mod 2 <> 0 OrElse temp <= 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                    MsgBox("Length must be even number")
                                End If
                            End If

                            ' The 11-bit identifier is kept within 0 to 2047 by clamping each end.
                            If e.ColumnIndex = 2 Then
                                '11 bits CAN ID range from 0 to 2047
                                If temp > 2047 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 2047
                                    MsgBox("11 Bits CAN ID cannot be over 2047")
                                ElseIf temp < 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("11 Bits CAN ID cannot be minus number")
                                End If

                            End If

                            Dim tempAddress As Integer
                            Try
                                ' An address cell that does not convert gets the next free
                                ' address, the same fill as in every other branch of this column.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'INSERT
                            ' An existing 11-bit row gets 2 in the edited column whether or not
                            ' the rest of the row holds data.
                            outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 2 'set default data length 2 
                        End If
                    Else 'cmbcanmode.selectedindex=2
                        ' This is the 29-bit table's version for rows above the last, with the
                        ' same gathering, checks and address fill.
                        If e.RowIndex >= outputData_CAN_29.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            ' The length is at most 8 and even. Example: 5 becomes 6, and -2
                            ' becomes Max(-1, 2) = 2.
                            If e.ColumnIndex = 1 Then 'CAN 
                                If temp > 8 Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be over 8")
                                ElseIf temp Mod 2 <> 0 OrElse temp <= 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                    MsgBox("Length must be even number")
                                End If
                            End If

                            ' The identifier is clamped to 0 to 536870911, with 0x1FFFFFFF as the
                            ' upper value written back.
                            If e.ColumnIndex = 2 Then
                                '29 bits CAN ID range from 0 to 536870911
                                If temp > &H1FFFFFFF Then

                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = &H1FFFFFFF
                                    MsgBox("29 Bits CAN ID cannot be over 536870911")
                                ElseIf temp < 0 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("29 Bits CAN ID cannot be minus number")
                                End If

                            End If

                            Dim tempAddress As Integer
                            Try
                                ' The final address fill for a row not yet in the 29-bit table.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'INSERT
                            ' An existing 29-bit row gets 2 in the edited column directly.
                            outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 2 'set default data length 2 
                        End If
                    End If
                End If 'end of  column 1,2
            Else 'all other columns
                ' This handles columns 3 and up on the grid's last row. The whole check sits in a
                ' loop over columns 1 onward, but the path for rows past the table's end returns
                ' on the first pass. The loop therefore only repeats while looking for data in a
                ' row the table already holds.
                If e.RowIndex = dgvOutputTable.Rows.Count - 1 Then 'last row of the grid
                    For j = 1 To dgvOutputTable.Columns.Count - 1 'just to check if any value is entered, otherwise it is empty, no data to check
                        If cmbCANMode.SelectedIndex = 0 Then
                            ' The row is not in the J1939 table yet, so the previous address and
                            ' length are gathered and the value is read from the grid, as for
                            ' columns 1 and 2.
                            If e.RowIndex >= outputData_J1939.Rows.Count Then
                                If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                    lastAddress = defaultStartAddress
                                ElseIf e.RowIndex >= 1 Then
                                    lastAddress = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0))
                                Else
                                    lastAddress = defaultStartAddress
                                End If

                                If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                    lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                                ElseIf e.RowIndex >= 1 Then
                                    lastLength = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1))
                                Else
                                    lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                                End If

                                ' The edited value is read from the grid. Anything that does not
                                ' convert ends the handler with nothing changed.
                                Dim temp As Integer
                                Try
                                    temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                                If cmbCANMode.SelectedIndex <> 0 AndAlso e.ColumnIndex = 4 Then 'CAN BUS BYTE POSITION
                                    If temp < 1 OrElse temp > 8 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 8")
                                    End If

                                End If

                                ' A J1939 data position outside 1 to 1785 is replaced by 1785.
                                If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 6 Then 'J1939 BYTE POSITION
                                    If temp < 1 OrElse temp > 1785 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1785
                                        MsgBox("Position is 1 to 1785")
                                    End If

                                End If

                                ' A J1939 priority outside 0 to 7 is replaced with 6 here. The
                                ' Select Case path clamps it to 0 or 7 instead.
                                If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 3 Then 'J1939 Priority
                                    If temp < 0 OrElse temp > 7 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 6
                                        MsgBox("J1939 Priority is 0 to 7")
                                    End If
                                End If

                                Dim tempAddress As Integer
                                Try
                                    ' This is the address fill for the new row, the same as for
                                    ' columns 1 and 2. The row above supplies the address and half
                                    ' its length, or the start address is used for row 0.
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                                Catch ex As Exception
                                    dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    Exit Sub
                                End Try
                                ' Returning here ends the column loop after its first pass. For a
                                ' row past the table's end, the loop variable j plays no part.
                                Exit Sub
                            ElseIf outputData_J1939.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                ' The row exists in the J1939 table. At the first column j holding
                                ' an Int32, the edited cell is set to 0, or to 1 if it is the
                                ' grid's last column. A row with nothing in it stays empty.
                                outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 0
                                If e.ColumnIndex = dgvOutputTable.Columns.Count - 1 Then 'the last column value must be number so that this row is meanful
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 1 'the last column = data count
                                End If
                                Exit For 'once value found in this row, quit for
                            End If
                        ElseIf cmbCANMode.SelectedIndex = 1 Then
                            ' For 11-bit CAN, a row not yet in the table: the previous address and
                            ' length are collected, and then the grid value is checked.
                            If e.RowIndex >= outputData_CAN_11.Rows.Count Then
                                If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                    lastAddress = defaultStartAddress
                                ElseIf e.RowIndex >= 1 Then
                                    lastAddress = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0))
                                Else
                                    lastAddress = defaultStartAddress
                                End If

                                If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                    lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                                ElseIf e.RowIndex >= 1 Then
                                    lastLength = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                                Else
                                    lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                                End If

                                Dim temp As Integer
                                Try
                                    temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                                ' A CAN data position outside 1 to 8 is replaced by 1.
                                If cmbCANMode.SelectedIndex <> 0 AndAlso e.ColumnIndex = 4 Then 'CAN BUS BYTE POSITION
                                    ' The replacement is the lower bound even for values above 8,
                                    ' so 9 becomes 1 here, while the Select Case path turns 9 into
                                    ' 8.
                                    If temp < 1 OrElse temp > 8 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 8")
                                    End If

                                End If

                                If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 6 Then 'J1939 BYTE POSITION
                                    If temp < 1 OrElse temp > 1785 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1785
                                        MsgBox("Position is 1 to 1785")
                                    End If

                                End If

                                If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 3 Then 'J1939 Priority
                                    If temp < 0 OrElse temp > 7 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 6
                                        MsgBox("J1939 Priority is 0 to 7")
                                    End If
                                End If

                                Dim tempAddress As Integer
                                Try
                                    ' If the address cell does not convert, the previous address
                                    ' plus half the previous length is written to it, and the
                                    ' handler returns.
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                                Catch ex As Exception
                                    dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    Exit Sub
                                End Try
                                Exit Sub
                            ElseIf outputData_CAN_11.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                ' The 11-bit row exists and holds data. The edited cell becomes 0,
                                ' or 1 in the grid's last column, and the scan stops.
                                outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 0
                                If e.ColumnIndex = dgvOutputTable.Columns.Count - 1 Then 'the last column value must be number so that this row is meanful
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 1 'the last column = data count
                                End If
                                Exit For 'once value found in this row, quit for
                            End If
                        Else 'cmbcanmode.selectedindex=2
                            ' For 29-bit CAN, a row not yet in the table: the same neighbour
                            ' gathering and grid-side checks as for the 11-bit table.
                            If e.RowIndex >= outputData_CAN_29.Rows.Count Then
                                If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                    lastAddress = defaultStartAddress
                                ElseIf e.RowIndex >= 1 Then
                                    lastAddress = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0))
                                Else
                                    lastAddress = defaultStartAddress
                                End If

                                If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                    lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                                ElseIf e.RowIndex >= 1 Then
                                    lastLength = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                                Else
                                    lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                                End If

                                Dim temp As Integer
                                Try
                                    temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                                ' A CAN data position outside 1 to 8 is replaced by 1.
                                If cmbCANMode.SelectedIndex <> 0 AndAlso e.ColumnIndex = 4 Then 'CAN BUS BYTE POSITION
                                    ' Example: a position of 0 or 12 is written back as 1.
                                    If temp < 1 OrElse temp > 8 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 8")
                                    End If

                                End If

                                If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 6 Then 'J1939 BYTE POSITION
                                    If temp < 1 OrElse temp > 1785 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1785
                                        MsgBox("Position is 1 to 1785")
                                    End If

                                End If

                                If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 3 Then 'J1939 Priority
                                    If temp < 0 OrElse temp > 7 Then
                                        dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 6
                                        MsgBox("J1939 Priority is 0 to 7")
                                    End If
                                End If

                                Dim tempAddress As Integer
                                Try
                                    ' The address fill for the new 29-bit row, followed by a
                                    ' return that ends the loop.
                                    tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                                Catch ex As Exception
                                    dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    Exit Sub
                                End Try
                                Exit Sub
                            ElseIf outputData_CAN_29.Rows(e.RowIndex).Item(j).GetType() Is GetType(System.Int32) Then  'value entered this column!
                                ' The 29-bit row exists and holds data. The edited cell becomes 0,
                                ' or 1 in the grid's last column.
                                outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 0
                                If e.ColumnIndex = dgvOutputTable.Columns.Count - 1 Then 'the last column value must be number so that this row is meanful
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 1 'the last column = data count
                                End If
                                Exit For 'once value found in this row, quit for
                            End If
                        End If
                    Next
                Else 'not last row
                    ' This handles columns 3 and up in rows above the last. Rows not yet in the
                    ' table are checked from the grid. Existing rows get 0, or 1 in the last
                    ' column, without a check for data.
                    If cmbCANMode.SelectedIndex = 0 Then
                        ' The J1939 row is not in the table yet, so the value and address come
                        ' from the grid, and the previous row supplies the fallback address.
                        If e.RowIndex >= outputData_J1939.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            ' A grid value that does not convert ends the handler with no change.
                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            If cmbCANMode.SelectedIndex <> 0 AndAlso e.ColumnIndex = 4 Then 'CAN BUS BYTE POSITION
                                If temp < 1 OrElse temp > 8 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                    MsgBox("Position is 1 to 8")
                                End If

                            End If

                            If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 6 Then 'J1939 BYTE POSITION
                                ' A data position outside 1 to 1785 becomes 1785.
                                If temp < 1 OrElse temp > 1785 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1785
                                    MsgBox("Position is 1 to 1785")
                                End If

                            End If

                            If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 3 Then 'J1939 Priority
                                ' Example: a priority of 9 or -1 is written back as 6, and 0 to 7
                                ' pass.
                                If temp < 0 OrElse temp > 7 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 6
                                    MsgBox("J1939 Priority is 0 to 7")
                                End If
                            End If

                            Dim tempAddress As Integer
                            Try
                                ' An address cell that does not convert is filled with the
                                ' previous address plus half the previous length.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'INSERT
                            ' An existing J1939 row gets 0 in the edited cell, or 1 when the
                            ' edited column is the grid's last.
                            outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 0
                            If e.ColumnIndex = dgvOutputTable.Columns.Count - 1 Then 'the last column value must be number so that this row is meanful
                                outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 1 'the last column = data count
                            End If
                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        ' For the 11-bit table in a row above the last: the value and address come
                        ' from the grid when the row is not yet in the table.
                        If e.RowIndex >= outputData_CAN_11.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            If cmbCANMode.SelectedIndex <> 0 AndAlso e.ColumnIndex = 4 Then 'CAN BUS BYTE POSITION
                                ' Example: a CAN position of 0 or 9 is written back as 1, and 1 to
                                ' 8 pass.
                                If temp < 1 OrElse temp > 8 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                    MsgBox("Position is 1 to 8")
                                End If

                            End If

                            If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 6 Then 'J1939 BYTE POSITION
                                If temp < 1 OrElse temp > 1785 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1785
                                    MsgBox("Position is 1 to 1785")
                                End If

                            End If

                            If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 3 Then 'J1939 Priority
                                If temp < 0 OrElse temp > 7 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 6
                                    MsgBox("J1939 Priority is 0 to 7")
                                End If
                            End If

                            Dim tempAddress As Integer
                            Try
                                ' The address fill for a row not yet in the 11-bit table, from the
                                ' row above or the start address.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'INSERT
                            ' An existing 11-bit row gets 0, or 1 in the grid's last column.
                            outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 0
                            If e.ColumnIndex = dgvOutputTable.Columns.Count - 1 Then 'the last column value must be number so that this row is meanful
                                outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 1 'the last column = data count
                            End If
                        End If
                    Else 'cmbcanmode.selectedindex=2
                        ' For the 29-bit table in a row above the last: the same grid-side checks
                        ' as for the other two tables.
                        If e.RowIndex >= outputData_CAN_29.Rows.Count Then
                            If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() IsNot GetType(System.Int32) Then 'here is not an actual data type cell
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0))
                            Else
                                lastAddress = defaultStartAddress
                            End If

                            If e.RowIndex >= 1 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() IsNot GetType(System.Int32) Then
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2 'just to prevent the possible error if the last length cell is not filled, but in this case, it should be modbus address
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) 'it may HAVE INPUT ERROR
                            Catch ex As Exception
                                Exit Sub
                            End Try

                            If cmbCANMode.SelectedIndex <> 0 AndAlso e.ColumnIndex = 4 Then 'CAN BUS BYTE POSITION
                                ' An out-of-range CAN position is replaced with 1.
                                If temp < 1 OrElse temp > 8 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                    MsgBox("Position is 1 to 8")
                                End If

                            End If

                            If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 6 Then 'J1939 BYTE POSITION
                                If temp < 1 OrElse temp > 1785 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1785
                                    MsgBox("Position is 1 to 1785")
                                End If

                            End If

                            If cmbCANMode.SelectedIndex = 0 AndAlso e.ColumnIndex = 3 Then 'J1939 Priority
                                If temp < 0 OrElse temp > 7 Then
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 6
                                    MsgBox("J1939 Priority is 0 to 7")
                                End If
                            End If

                            Dim tempAddress As Integer
                            Try
                                ' The address fill for a row not yet in the 29-bit table.
                                tempAddress = Convert.ToInt32(dgvOutputTable.Rows(e.RowIndex).Cells(0).Value) 'input entered Address
                            Catch ex As Exception
                                dgvOutputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                Exit Sub
                            End Try
                        Else 'INSERT
                            ' An existing 29-bit row gets 0, or 1 in the grid's last column.
                            outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 0
                            If e.ColumnIndex = dgvOutputTable.Columns.Count - 1 Then 'the last column value must be number so that this row is meanful
                                outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 1 'the last column = data count
                            End If
                        End If
                    End If
                End If
            End If 'columnindex

            ' Every path through the Catch block ends here, so the Select Case below only runs for
            ' values that were read from the table as Int32.
            Exit Sub
        End Try

        ' here below the cell holds a value already

        Select Case cmbCANMode.SelectedIndex
            ' From here lastAddress holds the edited value taken from the table. Each case clamps
            ' it, fills the row's address if it is missing, and writes the result back to the
            ' table. Columns without a Case, and mode indexes other than 0 to 2, get no change.
            Case 0 'J1939
                Select Case e.ColumnIndex
                    Case 0
                        ' Column 0 is the register address. An address outside the mode's range is
                        ' replaced and the handler returns, which skips the neighbour checks
                        ' further down.
                        If cmbNewModbusMode.SelectedIndex = 0 Then
                            If lastAddress < 40001 OrElse lastAddress > 50000 OrElse lastAddress = 49101 Then
                                MsgBox("Modbus Holding Registers address must be 40001 to 50000 but not 49101")
                                ' The replacement follows the row above when that row has an Int32
                                ' address: its address plus half its length, with 2 for a missing
                                ' length. Example: 40010 with length 4 gives 40012. Row 0, or a
                                ' row under an empty address, gets 40001. The cell is selected so
                                ' the user sees which value changed.
                                If e.RowIndex <> 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                    lastAddress = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                                    If outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                        lastLength = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                    Else
                                        lastLength = 2
                                    End If
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = 40001
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If
                                Exit Sub 'this is an invalid value entered. so just exit it. 
                            End If
                        Else 'jbus
                            ' In JBUS mode the replacement for row 0, or for a row under an empty
                            ' address, is defaultStartAddress, which is 0 here.
                            If lastAddress = 49100 OrElse lastAddress < 0 OrElse lastAddress > 65535 Then
                                MsgBox("JBUS Holding Registers address Cannot be 49100, and cannot be minus and over 65535")
                                If e.RowIndex <> 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                    lastAddress = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                                    If outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                        lastLength = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                    Else
                                        lastLength = 2
                                    End If
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = defaultStartAddress
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If
                                Exit Sub 'this is an invalid value entered. so just exit it. 
                            End If
                        End If

                        ' now, data validation for modbus address only will be made 
                        If e.RowIndex = 0 Then 'the first row
                            ' Row 0 has no row above, only a row below. If row 1 is missing or its
                            ' address does not convert, nextAddress becomes 65536, which no
                            ' address accepted by the range checks reaches.
                            Dim nextAddress As Integer
                            Try
                                nextAddress = CInt(outputData_J1939.Rows(e.RowIndex + 1).Item(e.ColumnIndex))
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try
                            ' An address at or above row 1's address is set to one less than it.
                            ' Example: with 40005 in row 1, typing 40007 in row 0 gives 40004, and
                            ' the handler returns.
                            If lastAddress >= nextAddress Then
                                lastAddress = IIf(nextAddress = 65536, defaultStartAddress, nextAddress - 1)
                                MsgBox("Modbus/Jbus Holding register address is too big")
                                outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress
                                Exit Sub
                            End If
                        Else
                            ' Later rows are bounded from below by the row above. nextAddress
                            ' first holds that previous row's address, and the lower bound is it
                            ' plus half the previous length, or plus 1 when the length is missing.
                            Dim nextAddress As Integer
                            If outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                nextAddress = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex))

                                If outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                    lastLength = Convert.ToInt32(outputData_J1939.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                Else
                                    lastLength = 2
                                End If
                                ' Example: previous 40001 with length 6 gives a floor of 40004. A
                                ' typed 40002 is raised to 40004 and written, and the handler then
                                ' goes on to the upper check.
                                If lastAddress < nextAddress + lastLength \ 2 Then
                                    lastAddress = nextAddress + lastLength \ 2
                                    MsgBox("Modbus/Jbus Holding register address is too small")
                                    outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress
                                End If

                            End If

                            ' The upper bound is the next row's address. 65536 stands for a
                            ' missing or unreadable next address and turns the check off.
                            Try
                                nextAddress = CInt(outputData_J1939.Rows(e.RowIndex + 1).Item(0))
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try

                            ' The upper check runs after the lower one, so when they overlap the
                            ' value ends at nextAddress - 1. Example: previous 40001 with length 4
                            ' and next 40003 turn a typed 40002 into 40003 and then 40002. If
                            ' neither bound is crossed nothing is written, since the table already
                            ' holds the value.
                            If lastAddress >= nextAddress AndAlso Not nextAddress = 65536 Then
                                MsgBox("Modbus/Jbus Holding register address is too big")
                                outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = nextAddress - 1
                                Exit Sub
                            End If
                        End If
                    ' Column 1 is the length. Here lastAddress holds the typed length, not an
                    ' address.
                    Case 1 'CAN MESSAGE DATA LENGTH
                        ' Length rules: capped at 1786, odd values go up by one and lose their
                        ' sign, and zero or negative even values become 2. The odd test comes
                        ' before the sign test, so -5 becomes -4 and then 4, while -4 becomes 2.
                        ' -1 becomes 0, which is raised to 2, the least length.
                        If lastAddress > 0 + 1786 Then
                            MsgBox("Length cannot be over 1786")
                            lastAddress = 0 + 1786

                        ElseIf lastAddress Mod 2 <> 0 Then
                            MsgBox("Length must be positive Even Number")
                            lastAddress = lastAddress + 1
                            lastAddress = Math.Max(Abs(lastAddress), 2)
                        ElseIf lastAddress <= 0 Then
                            MsgBox("Length must be positive Even Number")
                            lastAddress = 2
                        End If

                        ' When the row's own address is not an Int32, it is filled in. The source
                        ' is the row above: its address plus half its length, or its address + 1
                        ' when that length is missing, which matches the 2 \ 2 used as the default
                        ' length elsewhere.
                        If Not outputData_J1939.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then

                            ' Example: a row above at 40010 with length 8 gives 40014, and a row
                            ' above at 40010 with no length gives 40011.
                            If e.RowIndex > 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else
                                ' The first row has nothing above it, and a row whose row above has no
                                ' address has no address to follow, so it takes the mode's start
                                ' address: 40001 for Modbus, 0 for JBUS.
                                outputData_J1939.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If

                        ' The corrected length is written back even when it did not change. The
                        ' address above is set first, so a row that was empty ends with both
                        ' values.
                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress


                    ' Column 2 is the PGN. Negative values are negated, and values from 0x40000
                    ' (262144) up become 0x3FFFF (262143).
                    Case 2 'PGN
                        If lastAddress < 0 Then
                            MsgBox("PGN must be positive Number")
                            lastAddress = -lastAddress

                        ElseIf lastAddress >= &H40000 Then

                            MsgBox("Maximum PGN is 262143 ")
                            lastAddress = &H3FFFF
                        End If

                        ' PF is bits 8 to 15. Example: 0xEA12 gives a PF of 0xEA00, below 0xF000,
                        ' so the PGN becomes 0xEA00 with a message. 0xFEF1 gives a PF of 0xFE00
                        ' and is kept as typed.
                        Dim PF As Integer = lastAddress And &HFF00

                        If (PF < &HF000) Then
                            If lastAddress <> (lastAddress And &H3FF00) Then
                                MsgBox("No this PGN for PDU Format 1 ")

                            End If

                            ' Masking with &H3FF00 keeps bits 8 to 17 and clears bits 0 to 7. For
                            ' a PGN whose low byte is already 0 it changes nothing, and no message
                            ' was shown.
                            lastAddress = lastAddress And &H3FF00
                        End If

                        ' e.rowindex but not e.rowIndex -1 
                        If Not outputData_J1939.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            ' This is the same address fill as for the length column: from the row
                            ' above, or the start address when there is no usable row above.
                            If e.RowIndex > 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_J1939.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    ' In column 3 the priority is clamped to the nearest bound, 0 or 7. The Catch
                    ' path substitutes 6 instead.
                    Case 3 'J1939 Priority    
                        If lastAddress < 0 Then
                            MsgBox("Priority must be non-negative Number")
                            lastAddress = 0

                        ElseIf lastAddress >= 8 Then

                            MsgBox("Priority Max value is 7 ")
                            lastAddress = 7
                        End If

                        ' A row whose first filled value is its priority gets its address here,
                        ' before the priority is stored.
                        If Not outputData_J1939.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else
                                outputData_J1939.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If
                        End If
                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 4 'destination address
                        ' Destination 0xFE (254), negatives and values over 0xFF (255) are
                        ' replaced with 255. Example: 253 and 0 pass unchanged, and 254 or 300
                        ' become 255.
                        If lastAddress = &HFE OrElse lastAddress < 0 OrElse lastAddress > &HFF Then
                            MsgBox("Destination address cannot be 254 or negative number or over 255")
                            lastAddress = 255 'set to the default value
                        End If

                        If Not outputData_J1939.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else
                                outputData_J1939.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 5 'update rate
                        ' The update rate must be 0 to 60000. Anything else becomes 0, so 60001
                        ' and -1 both end at 0.
                        If lastAddress < 0 OrElse lastAddress > 60000 Then
                            MsgBox("Update Rate cannot be minus or over 60000")
                            lastAddress = 0 'set to the default value
                        End If

                        If Not outputData_J1939.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else
                                outputData_J1939.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 6 'data position
                        ' Data position: values above 1785 become 1785, and 0 or negatives become
                        ' 1. The tests are exclusive, so at most one message appears.
                        If lastAddress > 1785 Then
                            MsgBox("Data Posion must be 1 to 1785")
                            lastAddress = 1785
                        ElseIf lastAddress = 0 Then
                            MsgBox("Data Posion is 1-based index, it should be 1 for first location")
                            lastAddress = 1
                        ElseIf lastAddress < 0 Then
                            MsgBox("Data Posion must be positive number")
                            lastAddress = 1
                        End If


                        If Not outputData_J1939.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then

                            If e.RowIndex > 0 AndAlso outputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_J1939.Rows(e.RowIndex).Item(0) = CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_J1939.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_J1939.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        ' The clamped position is stored in the J1939 table, after any address
                        ' fill above.
                        outputData_J1939.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress 'j1939
                End Select
            ' The 11-bit CAN cases follow the same plan. Column 0 matches J1939, column 1 differs
            ' only in its limit of 8, and columns 2 to 4 are the identifier, update rate and data
            ' position.
            Case 1 'case of can 11 bits
                Select Case e.ColumnIndex
                    Case 0
                        ' These address checks are the same as the J1939 ones, applied to
                        ' outputData_CAN_11. A failed range check replaces the address and
                        ' returns.
                        If cmbNewModbusMode.SelectedIndex = 0 Then
                            If lastAddress < 40001 OrElse lastAddress > 50000 OrElse lastAddress = 49101 Then
                                MsgBox("Modbus Holding Registers address must be 40001 to 50000 but not 49101")
                                If e.RowIndex <> 0 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                    lastAddress = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                                    If outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                        lastLength = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                    Else
                                        lastLength = 2
                                    End If
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = 40001
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If
                                Exit Sub 'this is an invalid value entered. so just exit it. 
                            End If
                        Else 'jbus
                            If lastAddress = 49100 OrElse lastAddress < 0 OrElse lastAddress > 65535 Then
                                MsgBox("JBUS Holding Registers address Cannot be 49100, and cannot be minus and over 65535")
                                If e.RowIndex <> 0 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                    lastAddress = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                                    If outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                        lastLength = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                    Else
                                        lastLength = 2
                                    End If
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = defaultStartAddress
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If
                                Exit Sub 'this is an invalid value entered. so just exit it. 
                            End If
                        End If

                        ' now, data validation for modbus address only will be made 
                        If e.RowIndex = 0 Then 'the first row
                            Dim nextAddress As Integer
                            Try
                                ' Row 0 is capped by row 1's address. Example: with 40003 in row
                                ' 1, a typed 40003 becomes 40002.
                                nextAddress = CInt(outputData_CAN_11.Rows(e.RowIndex + 1).Item(e.ColumnIndex))
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try
                            If lastAddress >= nextAddress Then
                                lastAddress = IIf(nextAddress = 65536, defaultStartAddress, nextAddress - 1)
                                MsgBox("Modbus/Jbus Holding register address is too big")
                                outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress
                                Exit Sub
                            End If
                        Else
                            Dim nextAddress As Integer
                            ' The lower bound comes from the previous 11-bit row: its address plus
                            ' half its length, with 2 for a missing length.
                            If outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                nextAddress = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex))

                                If outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                    lastLength = Convert.ToInt32(outputData_CAN_11.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                Else
                                    lastLength = 2
                                End If
                                If lastAddress < nextAddress + lastLength \ 2 Then
                                    lastAddress = nextAddress + lastLength \ 2
                                    MsgBox("Modbus/Jbus Holding register address is too small")
                                    outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress
                                End If

                            End If

                            Try
                                nextAddress = CInt(outputData_CAN_11.Rows(e.RowIndex + 1).Item(0))
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try

                            ' The cap from the next row applies last, so it decides the final
                            ' value when it conflicts with the lower bound.
                            If lastAddress >= nextAddress AndAlso Not nextAddress = 65536 Then
                                MsgBox("Modbus/Jbus Holding register address is too big")
                                outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = nextAddress - 1
                                Exit Sub
                            End If
                        End If
                    Case 1 'can 11 bits Length
                        ' CAN lengths: values above 8 become 8. Odd values go up by one and then
                        ' take Max(Abs, 2), so 7 becomes 8, 1 becomes 2 and -3 becomes 2. Zero or
                        ' negative even values become 2.
                        If lastAddress > 8 Then
                            MsgBox("Length cannot be over 8")
                            lastAddress = 8

                        ElseIf lastAddress Mod 2 <> 0 Then
                            MsgBox("Length must be positive Even Number")
                            lastAddress = lastAddress + 1
                            lastAddress = Math.Max(Abs(lastAddress), 2)
                        ElseIf lastAddress <= 0 Then
                            MsgBox("Length must be positive Even Number")
                            lastAddress = 2
                        End If

                        ' A missing address for this row is filled from the row above, or with the
                        ' start address for row 0 or under an empty address.
                        If Not outputData_CAN_11.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_11.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If

                        outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 2 'can bus 11 bits ID            
                        ' Any identifier outside 0 to 2047 becomes 2047, negatives included, and
                        ' 2048 is the first value replaced. The Catch path sets negatives to 0
                        ' instead.
                        If lastAddress >= 2048 OrElse lastAddress < 0 Then
                            MsgBox("Range must be 0 to 2047 for CAN BUS 11 bits ID ")
                            lastAddress = 2047 '11 bits
                        End If


                        If Not outputData_CAN_11.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_11.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 3 'can bus 11 bits update rate
                        ' The update rate is limited to 0 to 60000, and any other value becomes 0.
                        If lastAddress < 0 OrElse lastAddress > 60000 Then
                            MsgBox("Update Rate cannot be minus or over 60000")
                            lastAddress = 0 'set to the default value
                        End If

                        If Not outputData_CAN_11.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1)) \ 2
                                End If
                            Else 'e.RowIndex=0
                                outputData_CAN_11.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 4 'can bus 11 bits Data Position
                        ' The CAN data position runs from 1 to 8: 0 and negatives become 1, and
                        ' anything over 8 becomes 8. The Catch path replaces any out-of-range
                        ' position with 1.
                        If lastAddress = 0 Then
                            MsgBox("Data Posion is 1-based index, it should be 1 for first location")
                            lastAddress = 1
                        ElseIf lastAddress < 0 Then
                            MsgBox("Data Posion is 1-based index, it should not be minus")
                            lastAddress = 1
                        ElseIf lastAddress > 8 Then
                            MsgBox("CAN BUS Maximum data Length is 8, data posion is too big")
                            lastAddress = 8
                        End If


                        If Not outputData_CAN_11.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_11.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_11.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_11.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If
                        End If
                        outputData_CAN_11.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                End Select
            ' The 29-bit CAN cases mirror the 11-bit ones except for the identifier range in
            ' column 2.
            Case 2 'can 29 bits
                Select Case e.ColumnIndex
                    Case 0
                        ' These address range checks are the same as for the other tables, applied
                        ' to outputData_CAN_29.
                        If cmbNewModbusMode.SelectedIndex = 0 Then
                            If lastAddress < 40001 OrElse lastAddress > 50000 OrElse lastAddress = 49101 Then
                                MsgBox("Modbus Holding Registers address must be 40001 to 50000 but not 49101")
                                If e.RowIndex <> 0 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                    lastAddress = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                                    If outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                        lastLength = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                    Else
                                        lastLength = 2
                                    End If
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = 40001
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If
                                Exit Sub 'this is an invalid value entered. so just exit it. 
                            End If
                        Else 'jbus
                            If lastAddress = 49100 OrElse lastAddress < 0 OrElse lastAddress > 65535 Then
                                MsgBox("JBUS Holding Registers address Cannot be 49100, and cannot be minus and over 65535")
                                If e.RowIndex <> 0 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                    lastAddress = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex))
                                    If outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                        lastLength = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                    Else
                                        lastLength = 2
                                    End If
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = defaultStartAddress
                                    dgvOutputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If
                                Exit Sub 'this is an invalid value entered. so just exit it. 
                            End If
                        End If


                        ' now, data validation for modbus address only will be made 
                        If e.RowIndex = 0 Then 'the first row
                            Dim nextAddress As Integer
                            Try
                                ' For row 0, a missing or unreadable row 1 address becomes 65536,
                                ' so only a real next address caps the value.
                                nextAddress = CInt(outputData_CAN_29.Rows(e.RowIndex + 1).Item(e.ColumnIndex))
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try
                            If lastAddress >= nextAddress Then
                                lastAddress = IIf(nextAddress = 65536, defaultStartAddress, nextAddress - 1)
                                MsgBox("Modbus/Jbus Holding register address is too big")
                                outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress
                                Exit Sub
                            End If
                        Else
                            Dim nextAddress As Integer
                            ' The lower bound comes from the row above, with nextAddress holding
                            ' that row's address.
                            If outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex).GetType() Is GetType(System.Int32) Then
                                nextAddress = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex))

                                If outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1).GetType() Is GetType(System.Int32) Then
                                    lastLength = Convert.ToInt32(outputData_CAN_29.Rows(e.RowIndex - 1).Item(e.ColumnIndex + 1))
                                Else
                                    lastLength = 2
                                End If
                                If lastAddress < nextAddress + lastLength \ 2 Then
                                    lastAddress = nextAddress + lastLength \ 2
                                    MsgBox("Modbus/Jbus Holding register address is too small")
                                    outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress
                                End If

                            End If

                            Try
                                ' The next row's address is read from column 0. If it is missing,
                                ' 65536 turns the upper check off.
                                nextAddress = CInt(outputData_CAN_29.Rows(e.RowIndex + 1).Item(0))
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try

                            If lastAddress >= nextAddress AndAlso Not nextAddress = 65536 Then
                                MsgBox("Modbus/Jbus Holding register address is too big")
                                outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = nextAddress - 1
                                Exit Sub
                            End If
                        End If
                    Case 1 'can 29 bits Length
                        ' Lengths follow the 11-bit rules: at most 8, even, and at least 2.
                        If lastAddress > 8 Then
                            MsgBox("Length cannot be over 8")
                            lastAddress = 8

                        ElseIf lastAddress Mod 2 <> 0 Then
                            MsgBox("Length must be positive Even Number")
                            lastAddress = lastAddress + 1
                            lastAddress = Math.Max(Abs(lastAddress), 2)
                        ElseIf lastAddress <= 0 Then
                            MsgBox("Length must be positive Even Number")
                            lastAddress = 2
                        End If

                        If Not outputData_CAN_29.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_29.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If

                        outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 2 'can bus 29 bits ID 

                        ' &H20000000 is 536870912, one past the 29-bit maximum. Negatives are also
                        ' set to &H1FFFFFFF here rather than to 0.
                        If lastAddress >= &H20000000 OrElse lastAddress < 0 Then
                            MsgBox("Range must be 0 to 536870911 for CAN BUS 29 bits ID ")
                            lastAddress = &H1FFFFFFF
                        End If


                        If Not outputData_CAN_29.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_29.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 3 'can bus 29 bits update rate
                        ' The update rate must be between 0 and 60000, and any other value is set
                        ' to 0.
                        If lastAddress < 0 OrElse lastAddress > 60000 Then
                            MsgBox("Update Rate cannot be minus or over 60000")
                            lastAddress = 0 'set to the default value
                        End If

                        If Not outputData_CAN_29.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_29.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                    Case 4 'can bus 29 bits data position

                        ' The data position is 1 to 8: 0 and negatives become 1, and values above
                        ' 8 become 8.
                        If lastAddress = 0 Then
                            MsgBox("Data Posion is 1-based index, it should be 1 for first location")
                            lastAddress = 1
                        ElseIf lastAddress < 0 Then
                            MsgBox("Data Posion is 1-based index, it should not be minus")
                            lastAddress = 1
                        ElseIf lastAddress > 8 Then
                            MsgBox("CAN BUS Maximum data Length is 8, data posion is too big")
                            lastAddress = 8
                        End If

                        ' A missing address is filled from the row above, or with the start
                        ' address.
                        If Not outputData_CAN_29.Rows(e.RowIndex).Item(0).GetType() Is GetType(System.Int32) Then
                            If e.RowIndex > 0 AndAlso outputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType() Is GetType(System.Int32) Then
                                If Not outputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType() Is GetType(System.Int32) Then
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + 1
                                Else
                                    outputData_CAN_29.Rows(e.RowIndex).Item(0) = CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(0)) + CInt(outputData_CAN_29.Rows(e.RowIndex - 1).Item(1)) \ 2

                                End If

                            Else 'e.RowIndex=0
                                outputData_CAN_29.Rows(e.RowIndex).Item(0) = defaultStartAddress
                            End If

                        End If
                        ' The clamped position is stored in the 29-bit table.
                        outputData_CAN_29.Rows(e.RowIndex).Item(e.ColumnIndex) = lastAddress

                End Select
        End Select


    End Sub

End Class
