' Checks and auto-fills rows of the input-register grid after each cell edit. It keeps one of
' three DataTables, chosen by cmbCANMode, within the limits of the protocol and of the address
' scheme chosen in cmbNewModbusMode. The handler first reads the edited cell from the selected
' table. If that read throws, because the cell is blank, not numeric, or in a grid row the table
' does not hold, it fills defaults or checks the grid's own value and returns. Otherwise it clamps
' the value by column and writes it back to the table. Address edits are also bounded by the
' addresses and lengths of the neighbouring rows.
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles CellEndEdit, so it runs after the grid has committed the edit. The same e.RowIndex
    ''' and e.ColumnIndex index both dgvInputTable and the chosen DataTable, so grid row n is read
    ''' as table row n. A grid row at or past the table's row count is checked through its grid
    ''' cells instead. The three protocol branches repeat one structure and differ only in the table
    ''' they touch and in their limits, such as a 1786-byte length for J1939 against 8 for both CAN
    ''' tables.
    ''' </summary>
    Private Sub dgvInputTable_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvInputTable.CellEndEdit

        ' lastAddress first receives the value read from the edited cell, whatever its column. The
        ' Select Case after the Try clamps it and writes it back, so for columns 1 to 5 it carries
        ' a length, ID, PGN, source, rate or position rather than an address. lastLength holds the
        ' length of the row above and nextAddress the address of the row below, used to bound
        ' address edits.
        Dim lastAddress, lastLength, nextAddress As Integer
        ' defaultStartAddress is the lowest address the protocol mode accepts: 30001 for Modbus
        ' (index 0) and 0 for JBUS. It is also the fallback address for a first row, or when the
        ' row above has no address.
        Dim defaultStartAddress As Integer = IIf(cmbNewModbusMode.SelectedIndex = 0, 30001, 0)
        ' Any exception in this block sends control to the Catch branch, which handles the cell
        ' and then exits. Causes include a DBNull cell that Convert.ToInt32 cannot cast, text that
        ' is not a number, or Rows(e.RowIndex) lying past the end of the table when the user types
        ' in a grid row with no table row.
        Try
            ' cmbCANMode index 0 selects the J1939 table, index 1 the 11-bit CAN table, and any
            ' other index the 29-bit table. The same three-way choice repeats throughout the
            ' handler, so a change to one protocol branch usually has to be made in all three.
            If cmbCANMode.SelectedIndex = 0 Then
                lastAddress = Convert.ToInt32(inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex))

            ElseIf cmbCANMode.SelectedIndex = 1 Then
                lastAddress = Convert.ToInt32(inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex))
            Else
                lastAddress = Convert.ToInt32(inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex))
            End If
        Catch ex As Exception
            ' Catch branch: the edited cell had no Integer in the table. The work splits by
            ' column. Column 0 is the address, columns 1 and 2 are the length and the ID or PGN,
            ' and every higher column is handled by the final Else.
            If e.ColumnIndex = 0 Then
                ' The first row has no row above to derive an address from, so the typed grid
                ' value is checked against the mode's range instead of being replaced by a
                ' computed address.
                If e.RowIndex = 0 Then
                    Dim rowcount As Integer = dgvInputTable.Rows.Count
                    Dim tempaddress As Integer
                    Try
                        ' The grid cell is read rather than the table, because the table cell
                        ' failed to convert or does not exist. If the grid value cannot be made an
                        ' Integer either, there is nothing to check and the handler returns
                        ' without a change or a message.
                        tempaddress = CInt(dgvInputTable.Rows(0).Cells(0).Value)
                    Catch ex3 As Exception
                        Exit Sub
                    End Try

                    If cmbNewModbusMode.SelectedIndex = 0 Then
                        ' Modbus mode accepts 30001 through 40000 except 39101 through 39199.
                        ' Example: 39150 fails and the cell becomes 30001, while 30500 passes and
                        ' is left as typed.
                        If tempaddress < 30001 OrElse tempaddress > 40000 OrElse (tempaddress >= 39101 AndAlso tempaddress <= 39199) Then
                            MsgBox("Modbus Input Registers address must be 30001 to 40000 but not 39101 to 39199")
                            ' The replacement goes into the grid cell, whereas the main path after
                            ' the Catch writes its corrections into the table. A valid first-row
                            ' address is left untouched, and the next row's address is not
                            ' compared on this path.
                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 30001
                        End If
                    Else
                        ' AndAlso binds tighter than OrElse in Visual Basic, so the last two tests
                        ' form one band check, 39100 through 39198. Example: 39150 or -5 becomes
                        ' 0, while 30001 passes unchanged.
                        If tempaddress = 39100 OrElse tempaddress < 0 OrElse tempaddress > 65535 OrElse tempaddress >= 39100 AndAlso tempaddress <= 39198 Then
                            MsgBox("JBUS Input Registers address Cannot be 39100 to 39198, and cannot be minus or over 65535")
                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                        End If
                    End If
                Else
                    ' The next free address is the row above's address plus half its length.
                    ' Length counts bytes and each input register holds two. Example: a row above
                    ' at 30001 with length 8 gives 30005. If the row above has no readable
                    ' address, defaultStartAddress is used. If its length is not an Integer, 2 is
                    ' used, which is one register.
                    Try
                        ' The address of the row above is read from the table, not the grid. When
                        ' that address is blank but a length is stored, the length is still added
                        ' to defaultStartAddress. Example in Modbus mode: a blank address above
                        ' with length 8 gives 30005.
                        If cmbCANMode.SelectedIndex = 0 Then
                            lastAddress = Convert.ToInt32(inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex))
                        ElseIf cmbCANMode.SelectedIndex = 1 Then
                            lastAddress = Convert.ToInt32(inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex))
                        Else
                            lastAddress = Convert.ToInt32(inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex))
                        End If
                    Catch ex4 As Exception
                        lastAddress = defaultStartAddress
                    End Try

                    If cmbCANMode.SelectedIndex = 0 Then
                        ' e.ColumnIndex + 1 is column 1, the length, because this branch only runs
                        ' for column 0. A blank cell reports DBNull as its type, so only a stored
                        ' Integer length is used.
                        If inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType Is GetType(Integer) Then
                            lastLength = Convert.ToInt32(inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1))
                        Else
                            lastLength = 2
                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        If inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType Is GetType(Integer) Then
                            lastLength = Convert.ToInt32(inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1))
                        Else
                            lastLength = 2
                        End If
                    Else
                        If inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType Is GetType(Integer) Then
                            lastLength = Convert.ToInt32(inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1))
                        Else
                            lastLength = 2
                        End If
                    End If

                    ' The grid's last row is handled apart from the others. When it already has a
                    ' table row, an address is filled in only if some other cell of that row holds
                    ' an Integer, so a row left entirely blank is not given an address.
                    If e.RowIndex = dgvInputTable.Rows.Count - 1 Then
                        If cmbCANMode.SelectedIndex = 0 Then
                            ' e.RowIndex < Rows.Count tells whether this grid row has a table row
                            ' behind it. When it does not, the values live only in the grid cells,
                            ' so the Else part reads and writes the grid.
                            If e.RowIndex < inputData_J1939.Rows.Count Then
                                Dim i As Integer
                                i = 1
                                ' The scan covers columns 1 onward and stops at the first Integer,
                                ' so one filled cell is enough. Example: row above at 30003 with
                                ' length 4, and this row holding a PGN, gives address 30005.
                                While i <= dgvInputTable.Columns.Count - 1
                                    If inputData_J1939.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                        Exit While
                                    End If
                                    i += 1
                                End While
                            Else 'updating the last row
                                ' For a grid row with no table row, the typed grid value is
                                ' range-checked against the same limits as the first row. A failed
                                ' conversion returns at once.
                                Dim temp As Integer
                                Try
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try

                                ' Mode 0 uses the Modbus range test and mode 1 the JBUS test. An
                                ' out-of-range value is replaced by the next free address. A typed
                                ' 0 is left alone in both modes: it skips the replacement here,
                                ' and it skips the lower-bound check in the Else.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (temp < 30001 OrElse temp > 40000 OrElse (temp >= 39101 AndAlso temp <= 39199))) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso ((temp >= 39100 AndAlso temp <= 39198) OrElse temp < 0 OrElse temp > 65535)) Then
                                    If temp <> 0 Then
                                        ' Example in Modbus mode: row above at 30001 with length 4
                                        ' and a typed 45000 gives 30003 in the grid cell.
                                        dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else
                                    If temp <> 0 Then
                                        ' A value in range must not fall below the next free
                                        ' address. Only this lower bound is checked; the row below
                                        ' is not consulted here. Example: row above at 30001 with
                                        ' length 8 gives 30005, so 30007 is kept and 30003 becomes
                                        ' 30005 with a message.
                                        If temp >= lastAddress + lastLength \ 2 Then
                                            ' Writing temp back stores the converted Integer in
                                            ' place of whatever the grid cell held, such as the
                                            ' text of a number.
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = temp
                                        Else
                                            MsgBox("Modbus/Jbus Input registers address is too small")
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If

                                    End If
                                End If
                            End If
                        ElseIf cmbCANMode.SelectedIndex = 1 Then
                            ' Same fill rule as the J1939 branch, applied to inputData_CAN_11. The
                            ' address of the grid's last row is restored only when another cell in
                            ' column 1 or beyond already holds an Integer.
                            If e.RowIndex < inputData_CAN_11.Rows.Count Then
                                Dim i As Integer
                                i = 1
                                While i <= dgvInputTable.Columns.Count - 1
                                    If inputData_CAN_11.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                        ' Example in JBUS mode: row above at 200 with length 8
                                        ' gives 204. CAN lengths are at most 8, so a CAN row
                                        ' advances the address by four registers at most.
                                        inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                        Exit While
                                    End If
                                    i += 1
                                End While
                            Else 'updating the last row
                                Dim temp As Integer
                                Try
                                    ' A non-integer entry in the grid's trailing row leaves the
                                    ' handler with no change, as in the J1939 branch.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try

                                ' Same range tests as above. Example in JBUS mode: a typed 70000
                                ' is replaced by the next free address, while a typed 0 is left as
                                ' it is.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (temp < 30001 OrElse temp > 40000 OrElse (temp >= 39101 AndAlso temp <= 39199))) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso ((temp >= 39100 AndAlso temp <= 39198) OrElse temp < 0 OrElse temp > 65535)) Then
                                    If temp <> 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else
                                    If temp <> 0 Then
                                        ' Example in Modbus mode: row above at 30010 with length 6
                                        ' gives a minimum of 30013, so 30012 becomes 30013 with a
                                        ' message.
                                        If temp >= lastAddress + lastLength \ 2 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = temp
                                        Else
                                            MsgBox("Modbus/Jbus Input registers address is too small")
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' The 29-bit table follows the same steps. The address is written into
                            ' the table row only when a later column already holds an Integer.
                            If e.RowIndex < inputData_CAN_29.Rows.Count Then
                                Dim i As Integer
                                i = 1
                                While i <= dgvInputTable.Columns.Count - 1
                                    If inputData_CAN_29.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                        ' lastAddress and lastLength here come from the row above,
                                        ' with fallbacks defaultStartAddress and 2. Example: a row
                                        ' above with no readable address and no length in JBUS
                                        ' mode gives 0 + 1 = 1.
                                        inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                        Exit While
                                    End If
                                    i += 1
                                End While
                            Else 'updating the last row
                                Dim temp As Integer
                                Try
                                    ' The grid's copy is read because the table holds no row at
                                    ' this index.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try

                                ' An invalid non-zero value becomes the next free address in the
                                ' grid cell. A zero is not replaced, so in Modbus mode a typed 0
                                ' stays although it is below 30001.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (temp < 30001 OrElse temp > 40000 OrElse (temp >= 39101 AndAlso temp <= 39199))) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso ((temp >= 39100 AndAlso temp <= 39198) OrElse temp < 0 OrElse temp > 65535)) Then
                                    If temp <> 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else
                                    If temp <> 0 Then
                                        ' Example: row above at 30020 with length 2 gives 30021. A
                                        ' typed 30021 is kept, since the comparison is
                                        ' greater-or-equal.
                                        If temp >= lastAddress + lastLength \ 2 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = temp
                                        Else
                                            MsgBox("Modbus/Jbus Input registers address is too small")
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Else

                        ' Not the grid's last row. A row with a table row behind it gets the next
                        ' free address at once, without the check on other cells that the last-row
                        ' path makes.
                        If cmbCANMode.SelectedIndex = 0 Then

                            If e.RowIndex < inputData_J1939.Rows.Count Then
                                ' Example: row above at 30005 with length 2 gives 30006 in the
                                ' table.
                                inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                            Else 'updating the last row
                                Dim temp As Integer
                                Try
                                    ' This Else covers a grid row before the last one that has no
                                    ' table row. It repeats the range and lower-bound checks on
                                    ' the grid cell.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try

                                ' Example in Modbus mode: 39120 lies in the rejected band, so it
                                ' is replaced by the next free address.
                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (temp < 30001 OrElse temp > 40000 OrElse (temp >= 39101 AndAlso temp <= 39199))) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso ((temp >= 39100 AndAlso temp <= 39198) OrElse temp < 0 OrElse temp > 65535)) Then
                                    If temp <> 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else
                                    If temp <> 0 Then
                                        If temp >= lastAddress + lastLength \ 2 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = temp
                                        Else
                                            MsgBox("Modbus/Jbus Input registers address is too small")
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf cmbCANMode.SelectedIndex = 1 Then

                            If e.RowIndex < inputData_CAN_11.Rows.Count Then
                                ' Same unconditional fill for the 11-bit table. Example: row above
                                ' at 30001 with length 8 gives 30005.
                                inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                            Else 'updating the last row
                                Dim temp As Integer
                                Try
                                    ' As in the other branches, a grid entry that cannot be
                                    ' converted ends the handler without a message.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try

                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (temp < 30001 OrElse temp > 40000 OrElse (temp >= 39101 AndAlso temp <= 39199))) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso ((temp >= 39100 AndAlso temp <= 39198) OrElse temp < 0 OrElse temp > 65535)) Then
                                    If temp <> 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else
                                    If temp <> 0 Then
                                        ' Example: row above at 100 with length 4 in JBUS mode
                                        ' needs at least 102. A typed 101 becomes 102 with a
                                        ' message.
                                        If temp >= lastAddress + lastLength \ 2 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = temp
                                        Else
                                            MsgBox("Modbus/Jbus Input registers address is too small")
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            End If

                        Else

                            If e.RowIndex < inputData_CAN_29.Rows.Count Then
                                ' Same unconditional fill for the 29-bit table, using the length
                                ' of the row above halved with integer division, so an odd length
                                ' such as 5 adds 2.
                                inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                            Else 'updating the last row
                                Dim temp As Integer
                                Try
                                    ' Grid-only path for the 29-bit table. Only range and lower
                                    ' bound are checked.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try


                                If (cmbNewModbusMode.SelectedIndex = 0 AndAlso (temp < 30001 OrElse temp > 40000 OrElse (temp >= 39101 AndAlso temp <= 39199))) OrElse (cmbNewModbusMode.SelectedIndex = 1 AndAlso ((temp >= 39100 AndAlso temp <= 39198) OrElse temp < 0 OrElse temp > 65535)) Then
                                    If temp <> 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                    End If
                                Else
                                    If temp <> 0 Then
                                        If temp >= lastAddress + lastLength \ 2 Then
                                            ' A value at or above the next free address is kept.
                                            ' Example: row above at 30001 with length 2 makes
                                            ' 30002 the least accepted value.
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = temp
                                        Else
                                            MsgBox("Modbus/Jbus Input registers address is too small")
                                            dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            ElseIf e.ColumnIndex = 1 OrElse e.ColumnIndex = 2 Then
                ' A length or ID/PGN cell was blanked or could not be read. On the grid's last
                ' row, a cell with a table row behind it is reset only when some cell of the row
                ' already holds an Integer. This scan starts at column 0, so an address alone is
                ' enough.
                If e.RowIndex = dgvInputTable.Rows.Count - 1 Then
                    If cmbCANMode.SelectedIndex = 0 Then
                        If e.RowIndex < inputData_J1939.Rows.Count Then
                            Dim i As Integer
                            i = 0
                            While i <= dgvInputTable.Columns.Count - 1
                                If inputData_J1939.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                    ' The value 2 is used for column 2 as well as column 1, so a
                                    ' blanked PGN also becomes 2. For a length, 2 bytes is one
                                    ' register.
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 2
                                    Exit While
                                End If
                                i += 1
                            End While
                        Else ' updating the last row
                            ' The AndAlso guard keeps row 0 from reading row -1. The row above's
                            ' address and length, with fallbacks defaultStartAddress and 2, are
                            ' used only if this row's address is still empty at the end.
                            If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                ' The assignment from Item(0) relies on implicit conversion. It
                                ' runs only after the type test has seen an Integer there.
                                lastAddress = inputData_J1939.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            ' Item(1) is the length column of the row above. CInt is reached only
                            ' after the type test has seen an Integer in that cell.
                            If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_J1939.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If
                            Dim temp As Integer
                            Try
                                ' The grid cell being edited is read. A non-integer entry ends the
                                ' handler with no change.
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try


                            ' Over 1786 is capped at 1786. Odd, zero or negative values become
                            ' Math.Max(temp + 1, 2). Examples: 5 gives 6, 0 gives 2, -4 gives 2,
                            ' and -3 gives -2, which Max raises to 2.
                            If e.ColumnIndex = 1 Then
                                'Length check
                                If temp > 1786 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1786
                                    MsgBox("Length cannot be bigger than 1786")
                                Else
                                    If temp Mod 2 <> 0 OrElse temp <= 0 Then
                                        ' The message is shown after the cell has already been
                                        ' corrected, so the user sees the replaced value behind
                                        ' the dialog.
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                        MsgBox("Length must be even number")
                                    End If
                                End If
                            End If
                            ' PGN rules apply in order: the sign is flipped, then values at or
                            ' above 262144 are capped, then PDU1 values are masked. The masking
                            ' reads temp after the first two steps, not the raw entry.
                            If e.ColumnIndex = 2 Then
                                'PGN check
                                If temp < 0 Then
                                    MsgBox("PGN must be positive Number")
                                    ' Example: -300 becomes 300. A negative value skips the upper
                                    ' cap in the Else, so only the later mask limits its size.
                                    temp = -temp
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                Else
                                    ' 262144 is 2 to the 18th, so 262143 is the largest 18-bit
                                    ' value. 300000 becomes 262143.
                                    If temp >= 262144 Then
                                        MsgBox("Maximum PGN is 262143 ")
                                        temp = 262143
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                    End If
                                End If
                                ' 65280 keeps bits 8 to 15, the J1939 PDU format byte. Below 61440
                                ' means that byte is under 240, which J1939 defines as PDU1, where
                                ' the low byte is a destination address and not part of the PGN.
                                ' 261888 keeps bits 8 to 17 and clears bits 0 to 7. Example: 59905
                                ' has PDU format 234, so it is reported and becomes 59904. 65226
                                ' has PDU format 254 and passes untouched.
                                If (temp And 65280) < 61440 Then ' PDU Format 1
                                    If temp <> (temp And 261888) Then
                                        MsgBox("No this PGN for PDU Format 1 ")
                                    End If
                                    temp = temp And 261888
                                    ' The masked value is written back even when it equals the
                                    ' typed one, which then shows no message.
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                End If
                            End If

                            ' The address cell is read only to find out whether it is still empty.
                            ' If it is, the fallback values computed at the top of this block fill
                            ' it. Example: row above at 30001 with length 6 gives 30004.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try

                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        ' 11-bit table, last grid row: a blank length or ID is reset to 2 only
                        ' when the row already holds an Integer somewhere, address included.
                        If e.RowIndex < inputData_CAN_11.Rows.Count Then
                            Dim i As Integer
                            i = 0
                            While i <= dgvInputTable.Columns.Count - 1
                                If inputData_CAN_11.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 2
                                    Exit While
                                End If
                                i += 1
                            End While
                        Else

                            ' Same neighbour lookup as the J1939 block. The e.RowIndex >= 1 test
                            ' comes first in each AndAlso, so row 0 never reads row -1.
                            If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_CAN_11.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try
                            ' CAN frames carry at most 8 data bytes, so the cap is 8. Examples: 9
                            ' gives 8 with the cap message, 7 gives 8, 3 gives 4, and 0 gives 2.
                            If e.ColumnIndex = 1 Then
                                'Length check
                                If temp > 8 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be bigger than 8")
                                Else
                                    If temp Mod 2 <> 0 OrElse temp <= 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                        MsgBox("Length must be even number")
                                    End If
                                End If
                            End If

                            ' An 11-bit ID is clamped into 0 to 2047, the largest 11-bit value.
                            ' 3000 becomes 2047 and -1 becomes 0. The main path after the Catch
                            ' sends a negative ID to 2047 instead.
                            If e.ColumnIndex = 2 Then
                                '11 bit id
                                If temp > 2047 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 2047
                                    MsgBox("11 Bits CAN ID cannot be over 2047")
                                ElseIf temp < 0 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("11 Bits CAN ID cannot be minus number")

                                End If
                            End If
                            ' Fills a still-empty address from the row above. Example in JBUS
                            ' mode: row above at 40 with length 8 gives 44.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    Else
                        ' 29-bit table, last grid row: the same reset to 2 as the other tables,
                        ' triggered by any Integer in the row.
                        If e.RowIndex < inputData_CAN_29.Rows.Count Then
                            Dim i As Integer
                            i = 0
                            While i <= dgvInputTable.Columns.Count - 1
                                If inputData_CAN_29.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 2
                                    Exit While
                                End If
                                i += 1
                            End While
                        Else

                            ' Neighbour lookup for the 29-bit table, with fallbacks
                            ' defaultStartAddress and 2 when the row above is missing or blank.
                            If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_CAN_29.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try
                            ' The same even-length rule with the CAN cap of 8. Example: 1 gives 2
                            ' and 6 passes unchanged.
                            If e.ColumnIndex = 1 Then

                                'Length check
                                If temp > 8 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be bigger than 8")
                                Else
                                    If temp Mod 2 <> 0 OrElse temp <= 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                        MsgBox("Length must be even number")
                                    End If
                                End If
                            End If


                            ' 536870911 is 2 to the 29th minus 1, the largest 29-bit ID. 600000000
                            ' becomes 536870911 and -10 becomes 0.
                            If e.ColumnIndex = 2 Then

                                '29 bit id
                                If temp > 536870911 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 536870911
                                    MsgBox("29 Bits CAN ID cannot be over 536870911")
                                ElseIf temp < 0 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("29 Bits CAN ID cannot be minus number")

                                End If
                            End If
                            ' As in the other branches, an empty address cell is filled last,
                            ' after the edited column has been corrected.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    End If


                Else
                    ' Not the grid's last row. A row with a table row behind it gets 2 in the
                    ' blanked length or PGN cell at once, without scanning the other cells.
                    If cmbCANMode.SelectedIndex = 0 Then
                        If e.RowIndex < inputData_J1939.Rows.Count Then
                            inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 2
                        Else

                            ' Grid-only path for a J1939 row before the last. It gathers the
                            ' fallback address and length from the row above, as the last-row path
                            ' does.
                            If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_J1939.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_J1939.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If
                            Dim temp As Integer
                            Try
                                ' The edited grid cell is read. Text that is not an integer
                                ' returns with no change.
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try

                            ' Example for this path: 1800 is capped to 1786, and 11 becomes 12
                            ' with the even-number message.
                            If e.ColumnIndex = 1 Then
                                'Length check
                                If temp > 1786 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1786
                                    MsgBox("Length cannot be bigger than 1786")
                                Else
                                    If temp Mod 2 <> 0 OrElse temp <= 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                        MsgBox("Length must be even number")
                                    End If
                                End If
                            End If
                            ' Same PGN steps as in the last-row path. Example: 262200 is capped to
                            ' 262143, whose PDU format byte is 255, so the mask does not apply.
                            If e.ColumnIndex = 2 Then
                                'PGN check
                                If temp < 0 Then
                                    MsgBox("PGN must be positive Number")
                                    temp = -temp
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                Else
                                    If temp >= 262144 Then
                                        MsgBox("Maximum PGN is 262143 ")
                                        temp = 262143
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                    End If
                                End If
                                ' Example: 60161 has PDU format 235, below 240, so its low byte is
                                ' cleared and 59904 is stored with a message.
                                If (temp And 65280) < 61440 Then
                                    If temp <> (temp And 261888) Then
                                        MsgBox("No this PGN for PDU Format 1 ")
                                    End If
                                    temp = temp And 261888
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = temp
                                End If
                            End If
                            ' Restores an empty address after the column edit. Example: row above
                            ' at 30008 with length 4 gives 30010.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If


                    ElseIf cmbCANMode.SelectedIndex = 1 Then
                        ' 11-bit table, row before the last with a table row: a blank length or ID
                        ' becomes 2.
                        If e.RowIndex < inputData_CAN_11.Rows.Count Then
                            inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 2
                        Else

                            ' The lookup of the row above is repeated for each branch. A blank
                            ' address above falls back to defaultStartAddress, and a blank length
                            ' above to 2.
                            If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_CAN_11.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try
                            ' Example: -5 is odd, so it becomes Math.Max(-4, 2), which is 2.
                            If e.ColumnIndex = 1 Then
                                'Length check
                                If temp > 8 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be bigger than 8")
                                Else
                                    If temp Mod 2 <> 0 OrElse temp <= 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                        MsgBox("Length must be even number")
                                    End If
                                End If
                            End If
                            ' Example: 2100 is held at 2047 and -3 is set to 0, each with a
                            ' message.
                            If e.ColumnIndex = 2 Then
                                '11 bit id
                                If temp > 2047 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 2047
                                    MsgBox("11 Bits CAN ID cannot be over 2047")
                                ElseIf temp < 0 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("11 Bits CAN ID cannot be minus number")

                                End If
                            End If
                            ' Address fill as in the other blocks. Example in Modbus mode with no
                            ' row above: 30001 + 2 \ 2 = 30002, because lastAddress and lastLength
                            ' fall back to 30001 and 2.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    Else

                        ' 29-bit table, row before the last with a table row: a blank length or ID
                        ' becomes 2.
                        If e.RowIndex < inputData_CAN_29.Rows.Count Then
                            inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 2
                        Else

                            ' Fallback values for the 29-bit grid-only path, used only if the
                            ' address cell turns out to be empty.
                            If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_CAN_29.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If

                            Dim temp As Integer
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try
                            ' Example: 10 is capped to 8 with the cap message, and 4 passes
                            ' unchanged.
                            If e.ColumnIndex = 1 Then
                                'Length check
                                If temp > 8 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 8
                                    MsgBox("Length cannot be bigger than 8")
                                Else
                                    If temp Mod 2 <> 0 OrElse temp <= 0 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Max(temp + 1, 2)
                                        MsgBox("Length must be even number")
                                    End If
                                End If
                            End If

                            ' Example: 536870912 is held at 536870911, and -1 becomes 0.
                            If e.ColumnIndex = 2 Then
                                '29 bit id
                                If temp > 536870911 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 536870911
                                    MsgBox("29 Bits CAN ID cannot be over 536870911")
                                ElseIf temp < 0 Then
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
                                    MsgBox("29 Bits CAN ID cannot be minus number")
                                End If
                            End If
                            ' Example: row above at 500 with length 8 in JBUS mode gives 504 when
                            ' this row's address is empty.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    End If
                End If
            Else

                ' Columns 3 and above were blanked or unreadable. For J1939 these are source,
                ' update rate and data position; for CAN they are update rate and data position.
                ' On the grid's last row, the For loop looks for an Integer in columns 1 onward
                ' before resetting the cell.
                If e.RowIndex = dgvInputTable.Rows.Count - 1 Then
                    For i As Integer = 1 To dgvInputTable.Columns.Count - 1
                        If cmbCANMode.SelectedIndex = 0 Then
                            If e.RowIndex < inputData_J1939.Rows.Count Then
                                ' With a table row behind the grid row, the first Integer found
                                ' sets the blanked cell and ends the loop. A row with no Integer
                                ' in columns 1 onward is left blank.
                                If inputData_J1939.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 0
                                    ' The grid's last column is set to 1 rather than 0. The
                                    ' data-position columns checked below are 1-based and turn 0
                                    ' into 1.
                                    If e.ColumnIndex = dgvInputTable.Columns.Count - 1 Then
                                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 1
                                    End If
                                    Exit For
                                End If
                            Else  ' updating the last row
                                ' A grid row with no table row is checked once, and the path ends
                                ' with Exit Sub. So in this case the For loop never moves on to a
                                ' second column.
                                If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                    lastAddress = defaultStartAddress
                                ElseIf e.RowIndex >= 1 Then
                                    lastAddress = inputData_J1939.Rows(e.RowIndex - 1).Item(0)
                                Else
                                    lastAddress = defaultStartAddress
                                End If
                                If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                    lastLength = 2
                                ElseIf e.RowIndex >= 1 Then
                                    lastLength = CInt(inputData_J1939.Rows(e.RowIndex - 1).Item(1))
                                Else
                                    lastLength = 2
                                End If

                                Dim temp As Integer
                                Try
                                    ' The grid cell for the edited column is read. A non-integer
                                    ' value ends the handler without a change.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try
                                If cmbCANMode.SelectedIndex <> 0 Then
                                    If e.ColumnIndex = 4 Then
                                        If temp < 1 OrElse temp > 8 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                            MsgBox("Position is 1 to 8")
                                        End If
                                    End If
                                End If
                                ' J1939 data position in column 5 accepts 1 to 1785 here; anything
                                ' else becomes 1. 1785 is one below the 1786-byte length cap.
                                If cmbCANMode.SelectedIndex = 0 Then
                                    If e.ColumnIndex = 5 Then
                                        If temp < 1 OrElse temp > 1785 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                            MsgBox("Position is 1 to 1785")
                                        End If
                                    End If
                                End If
                                ' An empty address is filled from the row above. Whether or not it
                                ' is filled, the handler then returns, leaving the For loop.
                                Try
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                                Catch EX5 As Exception
                                    dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                    Exit Sub
                                End Try
                                ' Returns after the checks so that the For loop does not repeat
                                ' them for the next column.
                                Exit Sub
                            End If
                        ElseIf cmbCANMode.SelectedIndex = 1 Then

                            If e.RowIndex < inputData_CAN_11.Rows.Count Then
                                ' 11-bit table: the blanked cell becomes 0, or 1 in the last
                                ' column, once any cell from column 1 on holds an Integer.
                                If inputData_CAN_11.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 0
                                    If e.ColumnIndex = dgvInputTable.Columns.Count - 1 Then
                                        inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 1
                                    End If
                                    Exit For
                                End If
                            Else  ' updating the last row
                                ' Fallback address and length for the 11-bit grid-only path.
                                ' Example: row above at 30002 with no length gives 30002 + 1 =
                                ' 30003.
                                If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                    lastAddress = defaultStartAddress
                                ElseIf e.RowIndex >= 1 Then
                                    lastAddress = inputData_CAN_11.Rows(e.RowIndex - 1).Item(0)
                                Else
                                    lastAddress = defaultStartAddress
                                End If
                                If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                    lastLength = 2
                                ElseIf e.RowIndex >= 1 Then
                                    lastLength = CInt(inputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                                Else
                                    lastLength = 2
                                End If

                                Dim temp As Integer
                                Try
                                    ' Reads the grid's value for the edited column.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try
                                ' CAN data position in column 4 accepts 1 to 8 here; anything else
                                ' becomes 1.
                                If cmbCANMode.SelectedIndex <> 0 Then
                                    If e.ColumnIndex = 4 Then
                                        If temp < 1 OrElse temp > 8 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                            MsgBox("Position is 1 to 8")
                                        End If
                                    End If
                                End If
                                If cmbCANMode.SelectedIndex = 0 Then
                                    If e.ColumnIndex = 5 Then
                                        If temp < 1 OrElse temp > 1785 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                            MsgBox("Position is 1 to 1785")
                                        End If
                                    End If
                                End If

                                ' Fills an empty address, then returns at the Exit Sub below,
                                ' ending the For loop after its first pass.
                                Try
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                                Catch EX5 As Exception
                                    dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                    Exit Sub
                                End Try
                                Exit Sub
                            End If

                        Else

                            If e.RowIndex < inputData_CAN_29.Rows.Count Then
                                ' 29-bit table: the same 0-or-1 reset, applied only when the
                                ' scanned column holds an Integer.
                                If inputData_CAN_29.Rows(e.RowIndex).Item(i).GetType Is GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 0
                                    If e.ColumnIndex = dgvInputTable.Columns.Count - 1 Then
                                        inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 1
                                    End If
                                    Exit For
                                End If
                            Else  ' updating the last row
                                ' Fallback values for the 29-bit grid-only path. Example: no row
                                ' above in JBUS mode gives 0 + 1 = 1.
                                If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                    lastAddress = defaultStartAddress
                                ElseIf e.RowIndex >= 1 Then
                                    lastAddress = inputData_CAN_29.Rows(e.RowIndex - 1).Item(0)
                                Else
                                    lastAddress = defaultStartAddress
                                End If
                                If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                    lastLength = 2
                                ElseIf e.RowIndex >= 1 Then
                                    lastLength = CInt(inputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                                Else
                                    lastLength = 2
                                End If

                                Dim temp As Integer
                                Try
                                    ' Reads the grid's value for the edited column. An unreadable
                                    ' value returns without a change.
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Catch EX5 As Exception
                                    Exit Sub
                                End Try
                                ' CAN data position in column 4 accepts 1 to 8; anything else
                                ' becomes 1.
                                If cmbCANMode.SelectedIndex <> 0 Then
                                    If e.ColumnIndex = 4 Then
                                        If temp < 1 OrElse temp > 8 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                            MsgBox("Position is 1 to 8")
                                        End If
                                    End If
                                End If
                                If cmbCANMode.SelectedIndex = 0 Then
                                    If e.ColumnIndex = 5 Then
                                        If temp < 1 OrElse temp > 1785 Then
                                            dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                            MsgBox("Position is 1 to 1785")
                                        End If
                                    End If
                                End If
                                ' Address fill for the 29-bit grid-only path. The Exit Sub below
                                ' ends the loop after its first pass.
                                Try
                                    temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                                Catch EX5 As Exception
                                    dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                    Exit Sub
                                End Try
                                Exit Sub
                            End If
                        End If
                    Next

                Else

                    ' Not the grid's last row. A row with a table row behind it gets 0 in the
                    ' blanked cell, or 1 in the grid's last column, without checking the rest of
                    ' the row.
                    If cmbCANMode.SelectedIndex = 0 Then

                        If e.RowIndex < inputData_J1939.Rows.Count Then
                            inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 0
                            If e.ColumnIndex = dgvInputTable.Columns.Count - 1 Then
                                inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 1
                            End If
                        Else  ' updating the last row
                            ' For a grid row before the last with no table row, the fallback
                            ' address and length come from the row above, as elsewhere.
                            If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_J1939.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_J1939.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_J1939.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If
                            Dim temp As Integer
                            Try
                                ' Reads the grid cell of the edited column so that it can be
                                ' range-checked.
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try

                            If cmbCANMode.SelectedIndex <> 0 Then
                                If e.ColumnIndex = 4 Then
                                    If temp < 1 OrElse temp > 8 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 8")
                                    End If
                                End If
                            End If
                            ' J1939 data position accepts 1 to 1785; anything else becomes 1.
                            If cmbCANMode.SelectedIndex = 0 Then
                                If e.ColumnIndex = 5 Then
                                    If temp < 1 OrElse temp > 1785 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 1785")
                                    End If
                                End If
                            End If

                            ' Fills an empty address. Example: row above at 30001 with length 10
                            ' gives 30006.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    ElseIf cmbCANMode.SelectedIndex = 1 Then

                        ' 11-bit table, row before the last with a table row: the blanked cell
                        ' becomes 0, or 1 in the last grid column.
                        If e.RowIndex < inputData_CAN_11.Rows.Count Then
                            inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 0
                            If e.ColumnIndex = dgvInputTable.Columns.Count - 1 Then
                                inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 1
                            End If
                        Else  ' updating the last row
                            ' Fallback values for the 11-bit grid-only path.
                            If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_CAN_11.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_CAN_11.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If

                            Dim temp As Integer
                            Try
                                ' Reads the grid's copy of the edited cell.
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try
                            ' CAN data position accepts 1 to 8; anything else becomes 1.
                            If cmbCANMode.SelectedIndex <> 0 Then
                                If e.ColumnIndex = 4 Then
                                    If temp < 1 OrElse temp > 8 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 8")
                                    End If
                                End If
                            End If
                            If cmbCANMode.SelectedIndex = 0 Then
                                If e.ColumnIndex = 5 Then
                                    If temp < 1 OrElse temp > 1785 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 1785")
                                    End If
                                End If
                            End If

                            ' An empty address is filled from the row above. Example in JBUS mode:
                            ' row above at 10 with length 2 gives 11.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    Else
                        ' 29-bit table, row before the last with a table row: the blanked cell
                        ' becomes 0, or 1 in the last grid column.
                        If e.RowIndex < inputData_CAN_29.Rows.Count Then
                            inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 0
                            If e.ColumnIndex = dgvInputTable.Columns.Count - 1 Then
                                inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 1
                            End If
                        Else  ' updating the last row
                            ' Fallback values for the 29-bit grid-only path.
                            If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(0).GetType IsNot GetType(Integer) Then
                                lastAddress = defaultStartAddress
                            ElseIf e.RowIndex >= 1 Then
                                lastAddress = inputData_CAN_29.Rows(e.RowIndex - 1).Item(0)
                            Else
                                lastAddress = defaultStartAddress
                            End If
                            If e.RowIndex >= 1 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1).Item(1).GetType IsNot GetType(Integer) Then
                                lastLength = 2
                            ElseIf e.RowIndex >= 1 Then
                                lastLength = CInt(inputData_CAN_29.Rows(e.RowIndex - 1).Item(1))
                            Else
                                lastLength = 2
                            End If

                            Dim temp As Integer
                            Try
                                ' Reads the grid's copy of the edited cell.
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            Catch EX5 As Exception
                                Exit Sub
                            End Try
                            ' CAN data position accepts 1 to 8; anything else becomes 1.
                            If cmbCANMode.SelectedIndex <> 0 Then
                                If e.ColumnIndex = 4 Then
                                    If temp < 1 OrElse temp > 8 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 8")
                                    End If
                                End If
                            End If
                            If cmbCANMode.SelectedIndex = 0 Then
                                If e.ColumnIndex = 5 Then
                                    If temp < 1 OrElse temp > 1785 Then
                                        dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1
                                        MsgBox("Position is 1 to 1785")
                                    End If
                                End If
                            End If

                            ' Address fill, as in every grid-only block.
                            Try
                                temp = Convert.ToInt32(dgvInputTable.Rows(e.RowIndex).Cells(0).Value)
                            Catch EX5 As Exception
                                dgvInputTable.Rows(e.RowIndex).Cells(0).Value = lastAddress + lastLength \ 2

                                Exit Sub
                            End Try
                        End If
                    End If

                End If
            End If
            ' Every Catch path ends here. So the clamping and neighbour checks below run only for
            ' a value that converted from a table row.
            Exit Sub

        End Try


        ' Main path: lastAddress is the Integer stored in the edited table cell. Each case clamps
        ' it for its column and writes the result to the table. Column 0 instead compares the
        ' address with its neighbours and returns early after a range error.
        Select Case cmbCANMode.SelectedIndex

            ' J1939 columns, as the messages name them: 0 address, 1 length, 2 PGN, 3 source, 4
            ' update rate, 5 data position.
            Case 0
                ' get lastLength if needed (in case modbus address get set)

                Select Case e.ColumnIndex
                    Case 0
                        If cmbNewModbusMode.SelectedIndex = 0 Then
                            ' An out-of-range Modbus address is replaced, not clamped. The first
                            ' row, or a row under a blank address, gets 30001. Any other row gets
                            ' the next free address after the row above.
                            If lastAddress < 30001 OrElse lastAddress > 40000 OrElse (lastAddress >= 39101 AndAlso lastAddress <= 39199) Then
                                MsgBox("Modbus Input Registers address must be 30001 to 40000 but not 39101 to 39199")
                                ' OrElse skips the row-above lookup for row 0. A row above counts
                                ' as missing when its address is not an Integer, which covers a
                                ' blank cell.
                                If e.RowIndex = 0 OrElse inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = 30001
                                    ' Selected = True highlights the corrected cell in the grid.
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    ' Example: row above at 30010 with length 6 and a typed 45000
                                    ' gives 30013.
                                    lastAddress = inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                    If inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                        lastLength = 2
                                    Else
                                        lastLength = inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                    End If
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If

                                ' Returning here skips the neighbour checks below. In the
                                ' first-row case lastAddress still holds the rejected value, so
                                ' those checks would compare the wrong number.
                                Exit Sub ' exit if needed
                            End If
                        Else
                            ' JBUS mode rejects 39100 to 39198 and anything outside 0 to 65535.
                            ' The fallback for a first row is defaultStartAddress, which is 0 in
                            ' this mode.
                            If lastAddress >= 39100 AndAlso lastAddress <= 39198 OrElse (lastAddress < 0 OrElse lastAddress > 65535) Then
                                MsgBox("JBUS Input Registers address Cannot be 39100 to 39198, and cannot be minus and over 65535")

                                ' In JBUS mode the first-row fallback is defaultStartAddress,
                                ' which is 0. A later row gets the next free address, as in Modbus
                                ' mode.
                                If e.RowIndex = 0 OrElse inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = defaultStartAddress
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    lastAddress = inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                    If inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                        lastLength = 2
                                    Else
                                        lastLength = inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                    End If
                                    ' Example: row above at 500 with length 8 and a typed 70000
                                    ' gives 504.
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True

                                End If

                                Exit Sub ' exit if needed
                            End If
                        End If

                        ' The first row has no lower neighbour, so only the next row's address
                        ' bounds it. The Catch handles both a missing row 1 and a blank address
                        ' there, since DBNull cannot become an Integer, and uses 65536 to mean no
                        ' limit.
                        If e.RowIndex = 0 Then
                            Try
                                nextAddress = inputData_J1939.Rows(e.RowIndex + 1)(e.ColumnIndex)
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try

                            If lastAddress >= nextAddress Then
                                ' When nextAddress is a real address, the value becomes
                                ' nextAddress - 1. Example: next row at 30010, typed 30012, result
                                ' 30009.
                                lastAddress = IIf(nextAddress = 65536, defaultStartAddress, nextAddress - 1)
                                MsgBox("Modbus/Jbus input register address is too big")
                                inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                            End If
                        Else
                            ' TmpInt3 first holds the row above's address and later the next row's
                            ' address. The lower check runs first, so when a value is both too
                            ' small and too big, the next-row bound is the one written last.
                            Dim TmpInt3 As Integer
                            ' With no address in the row above there is no lower bound, and only
                            ' the next-row check applies.
                            If inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType Is GetType(Integer) Then
                                TmpInt3 = inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                If inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                    lastLength = 2
                                Else
                                    lastLength = inputData_J1939.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                End If

                                ' Example: row above at 30001 with length 10 needs at least 30006,
                                ' so 30004 becomes 30006 with a message. lastAddress is updated so
                                ' the upper check below compares the raised value.
                                If lastAddress < TmpInt3 + lastLength \ 2 Then
                                    lastAddress = TmpInt3 + lastLength \ 2
                                    MsgBox("Modbus/Jbus input register address is too small")
                                    inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                                End If
                            End If
                            Try
                                ' Address of the next row. A missing row or a blank cell falls to
                                ' 65536, which disables the upper check.
                                TmpInt3 = inputData_J1939.Rows(e.RowIndex + 1)(0)
                            Catch ex As Exception
                                TmpInt3 = 65536 ' the last row'
                            End Try
                            ' Example: next row at 30020 and a typed 30020 stores 30019. The write
                            ' uses TmpInt3 - 1 directly and leaves lastAddress unchanged.
                            If lastAddress >= TmpInt3 AndAlso TmpInt3 <> 65536 Then
                                MsgBox("Modbus/Jbus input register address is too big")
                                inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = TmpInt3 - 1
                            End If
                        End If
                    ' Length in bytes is capped at 1786. Odd values are rounded up to even, and
                    ' zero or negative even values become 2. Math.Abs after the increment turns a
                    ' negative odd length positive: -3 becomes -2, then 2. -1 becomes 0, which is
                    ' raised to 2, the least length.
                    Case 1
                        If lastAddress > 1786 Then
                            MsgBox("Length cannot be bigger than 1786")
                            lastAddress = 1786
                        Else
                            If lastAddress Mod 2 <> 0 Then
                                MsgBox("Length must be positive Even Number")
                                lastAddress += 1
                                lastAddress = Math.Max(Math.Abs(lastAddress), 2)

                            ElseIf lastAddress <= 0 Then
                                MsgBox("Length must be positive Even Number")
                                lastAddress = 2
                            End If
                        End If
                        ' A row that still has no address, for example because the length was
                        ' typed first, gets the next free address. That is the row above's address
                        ' plus half its length, or plus 1 when that length is empty, which equals
                        ' the default length 2 divided by two. The first row, and a row whose row
                        ' above has no address either, gets defaultStartAddress.
                        If inputData_J1939.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_J1939.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_J1939.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + CInt(inputData_J1939.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_J1939.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        ' The clamped length is stored after any address fill, so the fill above
                        ' uses the row above's length, not this one.
                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                    ' Same PGN steps as in the Catch branch, here on the stored value. Example:
                    ' -59905 is negated to 59905, then masked to 59904 as a PDU1 PGN.
                    Case 2
                        If lastAddress < 0 Then
                            MsgBox("PGN must be positive Number")
                            lastAddress = -lastAddress
                        Else
                            If lastAddress >= 262144 Then
                                MsgBox("Maximum PGN is 262143 ")
                                lastAddress = 262143
                            End If
                        End If
                        ' Example: 61184 has PDU format 239 and an empty low byte, so it is kept
                        ' with no message. 61185 becomes 61184 with a message.
                        If (lastAddress And 65280) < 61440 Then ' PDU Format 1
                            If lastAddress <> (lastAddress And 261888) Then
                                MsgBox("No this PGN for PDU Format 1 ")
                            End If
                            lastAddress = lastAddress And 261888
                        End If
                        ' A PGN typed into a row with no address also gives that row its next free
                        ' address, by the same rule as the length case.
                        If inputData_J1939.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_J1939.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_J1939.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + CInt(inputData_J1939.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_J1939.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                    ' Source values 0 to 253 pass. 254 and above, or negatives, become 253.
                    ' Example: 255 gives 253, and so does -1.
                    Case 3
                        If lastAddress >= 254 OrElse lastAddress < 0 Then
                            MsgBox("source cannot be over 254 or negative number")
                            lastAddress = 253
                        End If
                        ' The address fill here lets a row started from the source column still
                        ' receive an address.
                        If inputData_J1939.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_J1939.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_J1939.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + CInt(inputData_J1939.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_J1939.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                    ' Update rates 0 to 60000 pass. Anything else becomes 0. Example: 70000 gives
                    ' 0.
                    Case 4
                        If lastAddress < 0 OrElse lastAddress > 60000 Then
                            MsgBox("Update Rate cannot be minus or over 60000")
                            lastAddress = 0
                        End If
                        ' Same address fill for a row started from the update-rate column.
                        If inputData_J1939.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_J1939.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_J1939.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + CInt(inputData_J1939.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_J1939.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                    ' Data position is 1-based. 0 and negatives become 1, and values over 1785 are
                    ' held at 1785. The Catch branch instead resets an out-of-range position to 1.
                    Case 5
                        If lastAddress = 0 Then
                            MsgBox("Data Posion is 1-based index, it should be 1 for first location")
                            lastAddress = 1
                        ElseIf lastAddress < 0 Then
                            MsgBox("Data Posion must be positive number")
                            lastAddress = 1
                        ElseIf lastAddress > 1785 Then
                            MsgBox("Position is 1 to 1785")
                            lastAddress = 1785
                        End If
                        ' Same address fill for a row started from the data-position column.
                        If inputData_J1939.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_J1939.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_J1939.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_J1939.Rows(e.RowIndex)(0) = CInt(inputData_J1939.Rows(e.RowIndex - 1)(0)) + CInt(inputData_J1939.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_J1939.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If

                        inputData_J1939.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                End Select
            ' 11-bit CAN columns: 0 address, 1 length, 2 ID, 3 update rate, 4 data position.
            Case 1

                Select Case e.ColumnIndex
                    Case 0
                        If cmbNewModbusMode.SelectedIndex = 0 Then
                            ' Same Modbus range rule as the J1939 case. Example: 29999 is rejected
                            ' and replaced by 30001 on the first row.
                            If lastAddress < 30001 OrElse lastAddress > 40000 OrElse (lastAddress >= 39101 AndAlso lastAddress <= 39199) Then
                                MsgBox("Modbus Input Registers address must be 30001 to 40000 but not 39101 to 39199")
                                ' A missing or blank address above leads to 30001. Otherwise the
                                ' row above's address plus half its length is stored and the cell
                                ' is highlighted.
                                If e.RowIndex = 0 OrElse inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = 30001
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    lastAddress = inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                    If inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                        lastLength = 2
                                    Else
                                        lastLength = inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                    End If
                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If

                                Exit Sub ' exit if needed
                            End If
                        Else
                            ' JBUS range check. The fallback for a first row is
                            ' defaultStartAddress, which is 0.
                            If lastAddress >= 39100 AndAlso lastAddress <= 39198 OrElse (lastAddress < 0 OrElse lastAddress > 65535) Then
                                MsgBox("JBUS Input Registers address Cannot be 39100 to 39198, and cannot be minus and over 65535")

                                ' JBUS replacement for the 11-bit table: 0 on the first row or
                                ' under a blank address, otherwise the next free address.
                                If e.RowIndex = 0 OrElse inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = defaultStartAddress
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    lastAddress = inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                    If inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                        lastLength = 2
                                    Else
                                        lastLength = inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                    End If
                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True

                                End If

                                Exit Sub ' exit if needed
                            End If
                        End If
                        ' The first row is bounded only by row 1's address. 65536 marks a missing
                        ' row or a blank address there.
                        If e.RowIndex = 0 Then
                            Try
                                nextAddress = inputData_CAN_11.Rows(e.RowIndex + 1)(e.ColumnIndex)
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try
                            ' Example: next row at 200 and a typed 250 gives 199 with a message.
                            If lastAddress >= nextAddress Then
                                lastAddress = IIf(nextAddress = 65536, defaultStartAddress, nextAddress - 1)
                                MsgBox("Modbus/Jbus input register address is too big")
                                inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                            End If
                        Else
                            ' TmpInt4 holds the row above's address, then the next row's. The
                            ' lower check runs first, so the upper bound wins when both fail.
                            Dim TmpInt4 As Integer
                            If inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType Is GetType(Integer) Then
                                TmpInt4 = inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                If inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                    lastLength = 2
                                Else
                                    lastLength = inputData_CAN_11.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                End If

                                ' Example: row above at 100 with length 8 needs at least 104, so a
                                ' typed 102 becomes 104.
                                If lastAddress < TmpInt4 + lastLength \ 2 Then
                                    lastAddress = TmpInt4 + lastLength \ 2
                                    MsgBox("Modbus/Jbus input register address is too small")

                                    inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                                End If
                            End If
                            Try
                                ' A missing next row or a blank address there gives 65536, which
                                ' turns the upper check off.
                                TmpInt4 = inputData_CAN_11.Rows(e.RowIndex + 1)(0)
                            Catch ex As Exception
                                TmpInt4 = 65536 ' the last row'
                            End Try
                            ' Example: next row at 300 and a typed 305 stores 299.
                            If lastAddress >= TmpInt4 AndAlso TmpInt4 <> 65536 Then
                                MsgBox("Modbus/Jbus input register address is too big")
                                inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = TmpInt4 - 1
                            End If
                        End If
                    ' CAN length rules: over 8 is held at 8, odd values are rounded up and made
                    ' positive, and zero or negative even values become 2. Examples: 9 gives 8, 7
                    ' gives 8, -7 gives -6 and then 6, and -6 gives 2.
                    Case 1
                        If lastAddress > 8 Then
                            MsgBox("Length cannot be bigger than 8")
                            lastAddress = 8
                        Else
                            If lastAddress Mod 2 <> 0 Then
                                MsgBox("Length must be positive Even Number")
                                lastAddress += 1
                                lastAddress = Math.Max(Math.Abs(lastAddress), 2)

                            ElseIf lastAddress <= 0 Then
                                MsgBox("Length must be positive Even Number")
                                lastAddress = 2
                            End If
                        End If
                        ' A row started by typing its length gets an address from the row above,
                        ' or defaultStartAddress when there is none.
                        If inputData_CAN_11.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_11.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_11.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        ' The clamped length is stored after the address fill.
                        inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                    ' An 11-bit ID outside 0 to 2047 becomes 2047, negatives included. Example:
                    ' 2048 gives 2047, and so does -5.
                    Case 2
                        If lastAddress >= 2048 OrElse lastAddress < 0 Then
                            MsgBox("Range must be 0 to 2047 for CAN BUS 11 bits ID ")
                            lastAddress = 2047
                        End If
                        ' Same address fill for a row started from the ID column.
                        If inputData_CAN_11.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_11.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_11.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                    ' Update rates 0 to 60000 pass. Anything else becomes 0.
                    Case 3
                        If lastAddress < 0 OrElse lastAddress > 60000 Then
                            MsgBox("Update Rate cannot be minus or over 60000")
                            lastAddress = 0
                        End If
                        ' Same address fill for a row started from the update-rate column.
                        If inputData_CAN_11.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_11.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_11.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                    ' CAN data position is 1-based within 8 bytes. 0 and negatives become 1, and
                    ' values over 8 become 8. Example: 9 gives 8.
                    Case 4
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
                        ' Same address fill for a row started from the position column.
                        If inputData_CAN_11.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_11.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_11.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_11.Rows(e.RowIndex)(0) = CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_11.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_11.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If

                        ' Stores the clamped position.
                        inputData_CAN_11.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                End Select

            ' 29-bit CAN columns: 0 address, 1 length, 2 ID, 3 update rate, 4 data position.
            Case 2

                Select Case e.ColumnIndex
                    Case 0
                        If cmbNewModbusMode.SelectedIndex = 0 Then
                            ' Same Modbus range test. An out-of-range value is replaced by 30001
                            ' or by the next free address, the cell is highlighted, and the
                            ' handler returns.
                            If lastAddress < 30001 OrElse lastAddress > 40000 OrElse (lastAddress >= 39101 AndAlso lastAddress <= 39199) Then
                                MsgBox("Modbus Input Registers address must be 30001 to 40000 but not 39101 to 39199")
                                ' A first row, or a row under a blank address, gets 30001.
                                If e.RowIndex = 0 OrElse inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = 30001
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    lastAddress = inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                    If inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                        lastLength = 2
                                    Else
                                        lastLength = inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                    End If
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                End If

                                Exit Sub ' exit if needed
                            End If
                        Else
                            ' JBUS range test for the 29-bit table. Example: 39120 is rejected.
                            If lastAddress >= 39100 AndAlso lastAddress <= 39198 OrElse (lastAddress < 0 OrElse lastAddress > 65535) Then
                                MsgBox("JBUS Input Registers address Cannot be 39100 to 39198, and cannot be minus and over 65535")
                                ' The replacement is defaultStartAddress, which is 0 here, for a
                                ' first row or a row under a blank address. Otherwise it is the
                                ' next free address.
                                If e.RowIndex = 0 OrElse inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = defaultStartAddress
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                                Else
                                    lastAddress = inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex)
                                    If inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                        lastLength = 2
                                    Else
                                        lastLength = inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                    End If
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress + lastLength \ 2
                                    dgvInputTable.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True

                                End If

                                Exit Sub ' exit if needed
                            End If
                        End If
                        ' The first row is compared only with row 1's address, and 65536 stands
                        ' for no next address.
                        If e.RowIndex = 0 Then
                            Try
                                nextAddress = inputData_CAN_29.Rows(e.RowIndex + 1)(e.ColumnIndex)
                            Catch ex As Exception
                                nextAddress = 65536
                            End Try
                            ' Example: next row at 30040 and a typed 30045 gives 30039.
                            If lastAddress >= nextAddress Then
                                lastAddress = IIf(nextAddress = 65536, defaultStartAddress, nextAddress - 1)
                                MsgBox("Modbus/Jbus input register address is too big")
                                inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                            End If
                        Else
                            ' TmpInt5 holds the row above's address and then the next row's, as
                            ' TmpInt3 and TmpInt4 do in the other branches.
                            Dim TmpInt5 As Integer
                            If inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex).GetType Is GetType(Integer) Then
                                TmpInt5 = inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex)

                                If inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1).GetType IsNot GetType(Integer) Then
                                    lastLength = 2
                                Else
                                    lastLength = inputData_CAN_29.Rows(e.RowIndex - 1)(e.ColumnIndex + 1)
                                End If

                                ' Example: row above at 30001 with length 8 needs at least 30005,
                                ' so 30002 becomes 30005.
                                If lastAddress < TmpInt5 + lastLength \ 2 Then
                                    lastAddress = TmpInt5 + lastLength \ 2
                                    MsgBox("Modbus/Jbus input register address is too small")
                                    inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                                End If
                            End If
                            Try
                                ' A missing next row or a blank address there gives 65536, so only
                                ' the lower check applies.
                                TmpInt5 = inputData_CAN_29.Rows(e.RowIndex + 1)(0)
                            Catch ex As Exception
                                TmpInt5 = 65536 ' the last row'
                            End Try
                            ' Example: next row at 30050 and a typed 30060 stores 30049.
                            If lastAddress >= TmpInt5 AndAlso TmpInt5 <> 65536 Then
                                MsgBox("Modbus/Jbus input register address is too big")
                                inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = TmpInt5 - 1

                            End If
                        End If
                    ' Same CAN length rules as the 11-bit table. Example: 3 gives 4, and 10 gives
                    ' 8.
                    Case 1
                        If lastAddress > 8 Then
                            MsgBox("Length cannot be bigger than 8")
                            lastAddress = 8
                        Else
                            If lastAddress Mod 2 <> 0 Then
                                MsgBox("Length must be positive Even Number")
                                lastAddress += 1
                                lastAddress = Math.Max(Math.Abs(lastAddress), 2)

                            ElseIf lastAddress <= 0 Then
                                MsgBox("Length must be positive Even Number")
                                lastAddress = 2
                            End If
                        End If
                        ' Fills a blank address from the row above before the length is stored.
                        If inputData_CAN_29.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_29.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_29.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                    ' A 29-bit ID outside 0 to 536870911 becomes 536870911, negatives included.
                    ' The Catch branch sends a negative value to 0 instead.
                    Case 2  ' 29 bit id
                        If lastAddress >= 536870912 OrElse lastAddress < 0 Then
                            MsgBox("Range must be 0 to 536870911 for CAN BUS 29 bits ID ")
                            lastAddress = 536870911
                        End If
                        ' Same address fill for a row started from the ID column.
                        If inputData_CAN_29.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_29.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_29.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                    ' Update rates 0 to 60000 pass. Anything else becomes 0.
                    Case 3
                        If lastAddress < 0 OrElse lastAddress > 60000 Then
                            MsgBox("Update Rate cannot be minus or over 60000")
                            lastAddress = 0
                        End If
                        ' Same address fill for a row started from the update-rate column.
                        If inputData_CAN_29.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_29.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_29.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress

                    ' Data position 1 to 8. 0 and negatives become 1, and values over 8 become 8.
                    Case 4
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
                        ' Same address fill for a row started from the position column.
                        If inputData_CAN_29.Rows(e.RowIndex)(0).GetType IsNot GetType(Integer) Then
                            If e.RowIndex > 0 AndAlso inputData_CAN_29.Rows(e.RowIndex - 1)(0).GetType Is GetType(Integer) Then
                                If inputData_CAN_29.Rows(e.RowIndex - 1)(1).GetType IsNot GetType(Integer) Then
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + 1
                                Else
                                    inputData_CAN_29.Rows(e.RowIndex)(0) = CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(0)) + CInt(inputData_CAN_29.Rows(e.RowIndex - 1)(1)) \ 2
                                End If
                            Else
                                inputData_CAN_29.Rows(e.RowIndex)(0) = defaultStartAddress
                            End If
                        End If
                        ' Stores the clamped position in the 29-bit table.
                        inputData_CAN_29.Rows(e.RowIndex)(e.ColumnIndex) = lastAddress
                End Select
        End Select
    End Sub
End Class
