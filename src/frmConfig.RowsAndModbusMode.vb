' Handlers for a configuration form that edit six DataTables, an input and an output table for
' each of the three CAN modes chosen by cmbCANMode index 0, 1 or 2, through two grids. The insert
' handlers work out a new row's address from the row above the selected one and refuse it if it
' would reach the selected row's address. The remove handlers delete the selected rows through
' each table's DefaultView. Changing cmbNewModbusMode rewrites the address column in all six
' tables, and the sort buttons order the grids by address, so that the insert handlers see
' neighbouring addresses in rising order.
Imports System.ComponentModel
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reports conversion or validation errors raised by the input grid instead of letting the
    ''' grid's default error handling run.
    ''' </summary>
    Private Sub dgvInputTable_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvInputTable.DataError
        MsgBox(e.Exception.Message)
        ' Cancelling stops the grid from committing the bad value, for example text typed into an
        ' Integer column, so the edit can be corrected.
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Builds a new row with address in column 0 and 2 in column 1, then inserts it before the
    ''' selected row of the table for the current CAN mode.
    ''' </summary>
    Private Sub btnInputInsert_Click(sender As Object, e As EventArgs) Handles btnInputInsert.Click
        Dim insertRow As DataRow
        ' Base address for a row inserted at the top: 30001 when new Modbus mode index 0 is
        ' chosen, otherwise 0.
        Dim modbus_addr As Integer = IIf(Me.cmbNewModbusMode.SelectedIndex = 0, 30001, 0)
        Dim indexAsNumber As Integer

        ' Only CAN mode indexes 0 to 2 are handled; the same mapping is used again when the row is
        ' inserted.
        Select Case Me.cmbCANMode.SelectedIndex
            Case 0
                insertRow = Me.inputData_J1939.NewRow
            Case 1
                insertRow = Me.inputData_CAN_11.NewRow
            Case 2
                insertRow = Me.inputData_CAN_29.NewRow
        End Select

        ' With no row selected, SelectedRows(0) throws, which the catch turns into a prompt.
        Try
            indexAsNumber = Me.dgvInputTable.SelectedRows(0).Index
        Catch ex As Exception
            MsgBox("Please select one row firstly")
            Return
        End Try

        If indexAsNumber > 0 Then      ' not first row to be added
            ' A previous row whose address is not an Integer, such as an empty DBNull cell, cannot
            ' seed the new address, so the insert stops with "no data".
            If Me.dgvInputTable.Rows(indexAsNumber - 1).Cells(0).Value.GetType = GetType(Integer) Then
                Dim nextAddress As Integer
                Try
                    ' The selected row's address is the upper limit; an empty cell that fails
                    ' conversion, or a zero, sets the limit to 65536.
                    nextAddress = Me.dgvInputTable.Rows(indexAsNumber).Cells(0).Value
                Catch ex As Exception
                    nextAddress = 65536
                End Try

                If nextAddress = 0 Then nextAddress = 65536

                If Me.dgvInputTable.Rows(indexAsNumber - 1).Cells(1).Value.GetType = GetType(Integer) Then
                    ' Integer division binds before the addition, so this is previous address plus
                    ' half of column 1: a row at 30010 with 4 in column 1 gives 30012. If column 1
                    ' is not an Integer, the address is the previous address plus 1.
                    insertRow(0) = CInt(Me.dgvInputTable.Rows(indexAsNumber - 1).Cells(0).Value) + CInt(Me.dgvInputTable.Rows(indexAsNumber - 1).Cells(1).Value) \ 2
                    insertRow(1) = 2
                Else
                    insertRow(0) = CInt(Me.dgvInputTable.Rows(indexAsNumber - 1).Cells(0).Value) + 1
                    insertRow(1) = 2
                End If
                ' Addresses must stay below the selected row's address: above, if the selected row
                ' holds 30012, the computed 30012 is refused.
                If CInt(insertRow(0)) >= nextAddress Then
                    MsgBox("Cannot insert because no room for this address")
                    Return
                End If
            Else
                MsgBox("no data")
                Return
            End If
        Else
            ' Inserting at the top always uses the mode's base address as the new row's address.
            Dim nextAddress As Integer
            Try
                nextAddress = Me.dgvInputTable.Rows(indexAsNumber).Cells(0).Value
            Catch ex As Exception
                ' If the top row's address can't be read, the limit is set one past the base
                ' address so the equality check below cannot fail.
                nextAddress = modbus_addr + 1
            End Try

            ' A top row that already holds the base address leaves no room before it, since the
            ' new row would duplicate that address.
            If nextAddress = modbus_addr Then
                MsgBox("Cannot insert before modbus or Jbus first register address")
                Return
            End If

            insertRow(0) = modbus_addr
            insertRow(1) = 2
        End If

        ' The row is placed at the grid's selected index, so it lands before the selected row and
        ' takes its position.
        Select Case Me.cmbCANMode.SelectedIndex
            Case 0
                Me.inputData_J1939.Rows.InsertAt(insertRow, indexAsNumber)
            Case 1
                Me.inputData_CAN_11.Rows.InsertAt(insertRow, indexAsNumber)
            Case 2
                Me.inputData_CAN_29.Rows.InsertAt(insertRow, indexAsNumber)
        End Select
    End Sub

    ''' <summary>
    ''' Deletes every selected row from the table for the current CAN mode, one at a time.
    ''' </summary>
    Private Sub btnInputRemove_Click(sender As Object, e As EventArgs) Handles btnInputRemove.Click
        Dim iTotalRows As Integer
        Dim iIndex As Integer
        Dim iTimes As Integer

        Try
            ' The count is taken once; the loop below runs that many times because each deletion
            ' shrinks the selection.
            iTotalRows = Me.dgvInputTable.SelectedRows.Count
            iIndex = Me.dgvInputTable.SelectedRows(0).Index

        Catch ex As Exception
            MsgBox("Please select one row firstly")
            Return
        End Try

        Select Case Me.cmbCANMode.SelectedIndex
            Case 0
                For iTimes = 0 To iTotalRows - 1
                    ' The first selected row is read again on each pass, since deleting a row
                    ' shifts the indexes of the rows after it.
                    iIndex = Me.dgvInputTable.SelectedRows(0).Index
                    ' An index equal to or beyond the table's row count is the grid's blank line
                    ' for adding rows; the handler stops there, and rows already deleted in
                    ' earlier passes stay deleted.
                    If iIndex >= Me.inputData_J1939.Rows.Count Then
                        MsgBox("You cannot select last empty line")
                        Exit Sub
                    End If
                    ' The grid row index is used as the position in the table's DefaultView.
                    Me.inputData_J1939.DefaultView.Delete(iIndex)
                Next
            Case 1
                For iTimes = 0 To iTotalRows - 1
                    iIndex = Me.dgvInputTable.SelectedRows(0).Index
                    If iIndex >= Me.inputData_CAN_11.Rows.Count Then
                        MsgBox("You cannot select last empty line")
                        Exit Sub
                    End If
                    Me.inputData_CAN_11.DefaultView.Delete(iIndex)
                Next
            Case 2
                For iTimes = 0 To iTotalRows - 1
                    iIndex = Me.dgvInputTable.SelectedRows(0).Index
                    If iIndex >= Me.inputData_CAN_29.Rows.Count Then
                        MsgBox("You cannot select last empty line")
                        Exit Sub
                    End If
                    Me.inputData_CAN_29.DefaultView.Delete(iIndex)
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Same procedure as the input insert, for the output grid and tables, with 40001 as the mode 0
    ''' base address.
    ''' </summary>
    Private Sub btnOutputInsert_Click(sender As Object, e As EventArgs) Handles btnOutputInsert.Click
        Dim insertRow As DataRow
        Dim modbus_addr As Integer = IIf(Me.cmbNewModbusMode.SelectedIndex = 0, 40001, 0)
        Dim indexAsNumber As Integer

        Select Case Me.cmbCANMode.SelectedIndex
            Case 0
                insertRow = Me.outputData_J1939.NewRow
            Case 1
                insertRow = Me.outputData_CAN_11.NewRow
            Case 2
                insertRow = Me.outputData_CAN_29.NewRow
        End Select

        Try
            indexAsNumber = Me.dgvOutputTable.SelectedRows(0).Index
        Catch ex As Exception
            MsgBox("Please select one row firstly")
            Return

        End Try

        ' Example: a row at 40020 with 6 in column 1 above a selected row at 40025 gives 40023,
        ' which is below 40025 and so is inserted.
        If indexAsNumber > 0 Then      ' not first row to be added
            If Me.dgvOutputTable.Rows(indexAsNumber - 1).Cells(0).Value.GetType = GetType(Integer) Then
                Dim nextAddress As Integer
                Try
                    nextAddress = Me.dgvOutputTable.Rows(indexAsNumber).Cells(0).Value
                Catch ex As Exception
                    nextAddress = 65536
                End Try

                If nextAddress = 0 Then nextAddress = 65536

                If Me.dgvOutputTable.Rows(indexAsNumber - 1).Cells(1).Value.GetType = GetType(Integer) Then
                    insertRow(0) = CInt(Me.dgvOutputTable.Rows(indexAsNumber - 1).Cells(0).Value) + CInt(Me.dgvOutputTable.Rows(indexAsNumber - 1).Cells(1).Value) \ 2
                    insertRow(1) = 2
                Else
                    insertRow(0) = CInt(Me.dgvOutputTable.Rows(indexAsNumber - 1).Cells(0).Value) + 1
                    insertRow(1) = 2
                End If
                If CInt(insertRow(0)) >= nextAddress Then
                    MsgBox("Cannot insert because no room for this address")
                    Return
                End If
            Else
                MsgBox("no data")
                Return
            End If
        Else
            Dim nextAddress As Integer
            Try
                nextAddress = Me.dgvOutputTable.Rows(indexAsNumber).Cells(0).Value
            Catch ex As Exception
                nextAddress = modbus_addr + 1
            End Try

            If nextAddress = modbus_addr Then
                MsgBox("Cannot insert before modbus or Jbus first register address")
                Return
            End If

            insertRow(0) = modbus_addr
            insertRow(1) = 2
        End If

        ' The row goes into the output table of the current CAN mode at the selected grid index.
        Select Case Me.cmbCANMode.SelectedIndex
            Case 0
                Me.outputData_J1939.Rows.InsertAt(insertRow, indexAsNumber)
            Case 1
                Me.outputData_CAN_11.Rows.InsertAt(insertRow, indexAsNumber)
            Case 2
                Me.outputData_CAN_29.Rows.InsertAt(insertRow, indexAsNumber)
        End Select
    End Sub

    ''' <summary>
    ''' Same deletion loop as for inputs, applied to the output grid and its three tables.
    ''' </summary>
    Private Sub btnOutputRemove_Click(sender As Object, e As EventArgs) Handles btnOutputRemove.Click
        Dim iTotalRows As Integer
        Dim iIndex As Integer
        Dim iTimes As Integer

        Try
            iTotalRows = Me.dgvOutputTable.SelectedRows.Count
            iIndex = Me.dgvOutputTable.SelectedRows(0).Index

        Catch ex As Exception
            MsgBox("Please select one row firstly")
            Return
        End Try

        ' Each pass stops at the blank line for adding rows, so any rows deleted before it stay
        ' deleted.
        Select Case Me.cmbCANMode.SelectedIndex
            Case 0
                For iTimes = 0 To iTotalRows - 1
                    iIndex = Me.dgvOutputTable.SelectedRows(0).Index
                    If iIndex >= Me.outputData_J1939.Rows.Count Then
                        MsgBox("You cannot select last empty line")
                        Exit Sub
                    End If
                    Me.outputData_J1939.DefaultView.Delete(iIndex)
                Next
            Case 1
                For iTimes = 0 To iTotalRows - 1
                    iIndex = Me.dgvOutputTable.SelectedRows(0).Index
                    If iIndex >= Me.outputData_CAN_11.Rows.Count Then
                        MsgBox("You cannot select last empty line")
                        Exit Sub
                    End If
                    Me.outputData_CAN_11.DefaultView.Delete(iIndex)
                Next
            Case 2
                For iTimes = 0 To iTotalRows - 1
                    iIndex = Me.dgvOutputTable.SelectedRows(0).Index
                    If iIndex >= Me.outputData_CAN_29.Rows.Count Then
                        MsgBox("You cannot select last empty line")
                        Exit Sub
                    End If
                    Me.outputData_CAN_29.DefaultView.Delete(iIndex)
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Val reads the leading numeric part of the text, so "12abc" passes as 12, while empty text
    ''' gives 0 and fails the range check.
    ''' </summary>
    Private Sub cmbCurrentModbusMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCurrentModbusMode.SelectedIndexChanged
        If Me.cmbCurrentModbusMode.SelectedIndex = 0 Then
            ' Values above 247 and below 1, and text that is not a number, are rejected for mode
            ' index 0. The text is reset to 247 and selected for editing.
            If Val(Me.txtCurrentModbusAddr.Text) > 247 OrElse Val(Me.txtCurrentModbusAddr.Text) < 1 Then
                MsgBox("Slave address range: 1 to 247")
                Me.txtCurrentModbusAddr.Text = "247"
                Me.txtCurrentModbusAddr.SelectAll()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites column 0 in all six tables, not just the visible pair. This keeps the other CAN
    ''' modes consistent with the new addressing. CommuParam.RS485NewMode holds the mode the tables
    ''' use: picking that mode again, or Param2Form setting a loaded file's mode, leaves them as they are.
    ''' </summary>
    Private Sub cmbNewModbusMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbNewModbusMode.SelectedIndexChanged
        Dim addr As Integer
        Dim i As Integer

        ' Returning when the index already matches the stored mode means the six tables are
        ' rewritten once for each real change of mode, not again when the same index is set.
        If CommuParam Is Nothing OrElse Me.cmbNewModbusMode.SelectedIndex = CommuParam.RS485NewMode Then Exit Sub
        ' The mode is stored before the rewrite, so any later event for the same index exits at
        ' the guard above.
        CommuParam.RS485NewMode = Me.cmbNewModbusMode.SelectedIndex

        ' Only Integer cells are changed; DBNull or other values are left as they are.
        If Me.cmbNewModbusMode.SelectedIndex = 0 Then ' new modbus mode
            For i = 0 To Me.inputData_J1939.Rows.Count - 1
                If Me.inputData_J1939.Rows(i)(0).GetType = GetType(Integer) Then
                    addr = Me.inputData_J1939.Rows(i)(0)
                    ' Inputs become 30001 plus the value mod 10000, so 12 becomes 30013; a value
                    ' already at 30012 also becomes 30013, because the mod keeps only its last
                    ' four digits.
                    addr = addr Mod 10000             ' convert original number < 10000 with no impact
                    addr = addr + 30001
                    Me.inputData_J1939.Rows(i)(0) = addr
                End If
            Next

            ' Outputs use base 40001 the same way: 0 becomes 40001 and 9999 becomes 50000.
            For i = 0 To Me.outputData_J1939.Rows.Count - 1
                If Me.outputData_J1939.Rows(i)(0).GetType = GetType(Integer) Then
                    addr = Me.outputData_J1939.Rows(i)(0)
                    addr = addr Mod 10000                 ' convert original number < 10000 with no impact
                    addr = addr + 40001
                    Me.outputData_J1939.Rows(i)(0) = addr
                End If
            Next

            For i = 0 To Me.inputData_CAN_11.Rows.Count - 1
                If Me.inputData_CAN_11.Rows(i)(0).GetType = GetType(Integer) Then
                    addr = Me.inputData_CAN_11.Rows(i)(0)
                    addr = addr Mod 10000             ' convert original number < 10000 with no impact
                    addr = addr + 30001
                    Me.inputData_CAN_11.Rows(i)(0) = addr
                End If
            Next

            For i = 0 To Me.outputData_CAN_11.Rows.Count - 1
                If Me.outputData_CAN_11.Rows(i)(0).GetType = GetType(Integer) Then
                    addr = Me.outputData_CAN_11.Rows(i)(0)
                    addr = addr Mod 10000                 ' convert original number < 10000 with no impact
                    addr = addr + 40001
                    Me.outputData_CAN_11.Rows(i)(0) = addr
                End If
            Next

            For i = 0 To Me.inputData_CAN_29.Rows.Count - 1
                If Me.inputData_CAN_29.Rows(i)(0).GetType = GetType(Integer) Then
                    addr = Me.inputData_CAN_29.Rows(i)(0)
                    addr = addr Mod 10000             ' convert original number < 10000 with no impact
                    addr = addr + 30001
                    Me.inputData_CAN_29.Rows(i)(0) = addr
                End If
            Next

            For i = 0 To Me.outputData_CAN_29.Rows.Count - 1
                If Me.outputData_CAN_29.Rows(i)(0).GetType = GetType(Integer) Then
                    addr = Me.outputData_CAN_29.Rows(i)(0)
                    addr = addr Mod 10000             ' convert original number < 10000 with no impact
                    addr = addr + 40001
                    Me.outputData_CAN_29.Rows(i)(0) = addr
                End If
            Next

            ' The slave address range is checked only when switching to mode index 0. Out-of-range
            ' text, or text that is not a number, is reset to 247.
            If Val(Me.txtNewModbusAddr.Text) > 247 OrElse Val(Me.txtNewModbusAddr.Text) < 1 Then
                MsgBox("Slave address range: 1 to 247")
                Me.txtNewModbusAddr.Text = "247"
                Me.txtNewModbusAddr.SelectAll()
            End If
        Else
            ' Leaving mode 0 subtracts 1 from each Integer address and keeps the 30001 or 40001
            ' base, so 30013 becomes 30012 and 40001 becomes 40000.
            For i = 0 To Me.inputData_J1939.Rows.Count - 1
                If Me.inputData_J1939.Rows(i)(0).GetType = GetType(Integer) Then
                    Me.inputData_J1939.Rows(i)(0) = CInt(Me.inputData_J1939.Rows(i)(0)) - 1
                End If
            Next

            For i = 0 To Me.outputData_J1939.Rows.Count - 1
                If Me.outputData_J1939.Rows(i)(0).GetType = GetType(Integer) Then
                    Me.outputData_J1939.Rows(i)(0) = CInt(Me.outputData_J1939.Rows(i)(0)) - 1
                End If
            Next

            For i = 0 To Me.inputData_CAN_11.Rows.Count - 1
                If Me.inputData_CAN_11.Rows(i)(0).GetType = GetType(Integer) Then
                    Me.inputData_CAN_11.Rows(i)(0) = CInt(Me.inputData_CAN_11.Rows(i)(0)) - 1
                End If
            Next

            For i = 0 To Me.outputData_CAN_11.Rows.Count - 1
                If Me.outputData_CAN_11.Rows(i)(0).GetType = GetType(Integer) Then
                    Me.outputData_CAN_11.Rows(i)(0) = CInt(Me.outputData_CAN_11.Rows(i)(0)) - 1
                End If
            Next

            For i = 0 To Me.inputData_CAN_29.Rows.Count - 1
                If Me.inputData_CAN_29.Rows(i)(0).GetType = GetType(Integer) Then
                    Me.inputData_CAN_29.Rows(i)(0) = CInt(Me.inputData_CAN_29.Rows(i)(0)) - 1
                End If
            Next

            For i = 0 To Me.outputData_CAN_29.Rows.Count - 1
                If Me.outputData_CAN_29.Rows(i)(0).GetType = GetType(Integer) Then
                    Me.outputData_CAN_29.Rows(i)(0) = CInt(Me.outputData_CAN_29.Rows(i)(0)) - 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts the input grid by address in ascending order, so the row above the selected one holds
    ''' the next lower address, as the insert handler's room check expects.
    ''' </summary>
    Private Sub btnSortInput_Click(sender As Object, e As EventArgs) Handles btnSortInput.Click
        Me.dgvInputTable.Sort(Me.dgvInputTable.Columns(0), ListSortDirection.Ascending)
    End Sub

    ''' <summary>
    ''' Sorts the output grid by address in ascending order, for the same reason as the input sort.
    ''' </summary>
    Private Sub btnSortOutput_Click(sender As Object, e As EventArgs) Handles btnSortOutput.Click
        Me.dgvOutputTable.Sort(Me.dgvOutputTable.Columns(0), ListSortDirection.Ascending)
    End Sub
End Class
