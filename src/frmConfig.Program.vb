' Rebuilds lookup tables that tie CAN messages to Modbus registers from the input and
' holding-register grids, and writes them over SerialPort1 as frames 0 to 28 of 2048 bytes each.
' btnProgram_Click first validates the grids. It then derives distinct PF, PS and upper-identifier
' lists, message slots indexed by their three list positions, per-message byte offsets, and
' per-register entries that point into those slots, all kept in form-level arrays and counts
' shared with the rest of frmConfig. A Modbus write opens the transfer. Frames follow in a fixed
' order, each tried up to four times, and Program_Finished read after any frame can end the run
' early.
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "Program Function"
    ''' <summary>
    ''' Handles both program buttons. The stages must run in this order because each one indexes
    ''' arrays sized by the one before: grid checks, distinct-list passes that fix the list counts,
    ''' per-message passes that merge lengths and periods and then hand out byte offsets, register
    ''' passes that read those offsets, inverse lookups, and the serial transfer. Every pass walks
    ''' the views in the same sorted order, so list positions, message numbers and offsets agree
    ''' between passes. Any failed check shows a message, re-enables the three buttons and leaves.
    ''' </summary>
    Private Sub btnProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgram.Click, btnProgram2.Click
        Dim i As Integer
        Dim ID, PF, PS As Integer
        ' CANIDH13 is the third key of a message slot, next to PF and PS. J1939 inputs put two
        ' identifier bits into bits 8-9 with the source address in the low byte. J1939 outputs
        ' keep those two bits only. 29-bit mode keeps the top 13 bits. 11-bit mode never assigns
        ' it, so it stays 0 and its list ends up with the single value 0.
        Dim CANIDH13 As Integer
        Dim LoopTime As Integer
        Dim Count_CANIDH13_temp As Integer
        Dim Found_duplicate As Boolean
        ' RequestData and ResponseData are used only for the single Modbus command that opens the
        ' transfer; the frames themselves go through transmitBuf.
        Dim RequestData() As Byte
        Dim ResponseData() As Byte
        Dim LenReceived As UShort
        ' Each table gets two views over the same DataTable. The _PGN view is sorted by
        ' identifier, so all rows of one message are adjacent. The plain view is sorted by
        ' register address, so registers come out in Modbus order. Setting a view's Sort does not
        ' reorder the table or the grids.
        Dim view_inputs, view_inputs_PGN As DataView
        Dim view_outputs, view_outputs_PGN As DataView
        ' Positions of a row's CANIDH13, PF and PS values in their distinct lists. Together with
        ' the list counts they give the row's flat message slot.
        Dim IndexFound, IndexFound_PF, IndexFound_PS As Integer
        ' In the message passes DataLength holds the row's position column, and the byte end is
        ' DataLength - 1 + column 1. From frame 25 onward the same variable is reused as the index
        ' of the last byte written into transmitBuf.
        Dim DataLength As Integer
        Dim DataPosition As Integer
        Dim Priority, CANID As Integer
        Dim Same_Uniq_ID_Input_Output_Table As Boolean
        ' Register count of a row: column 1, a byte length, integer-divided by 2. So 4 bytes give
        ' 2, 5 bytes give 2, and 1 byte gives 0.
        Dim num_of_regs_high As Integer
        Dim Invert_PS_num, Invert_PF_num As Integer
        Dim ProgressMaximum As Integer
        ' Temp and LengthLowBits split a J1939 output Length into its priority bits (&H7000) and
        ' its byte end (&HFFF) while two rows are merged.
        Dim Temp As Short
        Dim Modbus_Address As UShort
        Dim LengthLowBits As Short
        ' Running totals. Count_PGN20_inputs and Count_PGN5_outputs number the distinct messages
        ' in first-seen order. The two Data_index counters are the next free byte offsets in the
        ' received and the transmitted data areas. Both pairs start at 0 for every click because
        ' they are locals.
        Dim Count_PGN20_inputs, Count_PGN20Data_input_index As Integer
        Dim Count_PGN5_outputs, Count_PGN5Data_output_index As Integer
        ' Passed to every TransmitOneFrame call. When it reads True after a sent frame, the run
        ' shows Success and no later frame is built or sent.
        Dim Program_Finished As Boolean

        ' transmitBuf is one buffer reused for every frame, so each frame overwrites only the
        ' bytes its layout covers. Count_ProgTx walks the entries being packed.
        Dim transmitBuf() As Byte
        Dim Count_ProgTx As Integer

        ' Set by either address check, so that both checks run and both sets of cells get coloured
        ' before the single exit that follows them.
        Dim Enter_into_check_overlap_address As Boolean = False

        ' The three buttons stay off for the whole handler, including the blocking serial
        ' transfer. Every exit path below turns all three back on.
        btnProgram.Enabled = False
        btnProgram2.Enabled = False
        DisconnectBut.Enabled = False

        ' The empty-cell check runs first and alone. When cells are missing, tab 1 is shown, the
        ' overlap and range checks are not run, and the handler leaves at once.
        If EmptyElement_Table() Then
            TabMap.SelectedIndex = 1
            MsgBox("Please check Red Cells which need data." & vbNewLine & "Please click De-Highlight button after correct all errors")
            Enter_into_check_overlap_address = True
            btnProgram.Enabled = True
            btnProgram2.Enabled = True
            DisconnectBut.Enabled = True
            Exit Sub
        End If

        ' Unlike the empty-cell check, these two checks do not exit at once. They only set the
        ' flag, so a table with both overlapping and out-of-range addresses gets both colourings
        ' and both messages in one click.
        If OverlapModbusAddress() Then
            TabMap.SelectedIndex = 1
            MsgBox("Please check Yellow Cells which have modbus/Jbus registers address overlapped." & vbNewLine & "Please click De-Highlight button after correct all errors")
            Enter_into_check_overlap_address = True
        End If
        ' Per its message, OverAddressMaxRange flags registers more than 2048 addresses past the
        ' first one.
        If OverAddressMaxRange() Then
            TabMap.SelectedIndex = 1
            MsgBox("Please check Green Cells which have modbus/Jbus registers address range over 2048 from first address." & vbNewLine & "Please click De-Highlight button after correct all errors")
            Enter_into_check_overlap_address = True
        End If


        If Enter_into_check_overlap_address = True Then
            btnProgram.Enabled = True
            btnProgram2.Enabled = True
            DisconnectBut.Enabled = True
            Exit Sub
        End If

        'Find total number of PS PF for inputs tables
        Count_PS_inputs = 0
        ' The counts live at form level and survive earlier runs, so each one is cleared before
        ' the lists are rebuilt. The list arrays themselves are not cleared. They are only
        ' overwritten up to the new counts, and every later read is bounded by those counts.
        Count_PF_inputs = 0
        Count_PS_outputs = 0
        Count_PF_outputs = 0
        Count_PGNInfo_inputs = 0
        Count_PGNInfo_outputs = 0
        Count_InputRegister = 0
        Count_OutputRegister = 0
        Count_CANIDH13_inputs = 0
        Count_CANIDH13_outputs = 0

        ' Index 0 reads the J1939 tables, 1 the 11-bit tables and 2 the 29-bit tables, and every
        ' later Select on cmbCANMode uses the same mapping. Column numbers differ by table. For
        ' example, the position is column 5 of J1939 inputs, column 6 of J1939 outputs and column
        ' 4 in the other tables.
        Select Case cmbCANMode.SelectedIndex
            Case 0
                view_inputs_PGN = New DataView(inputData_J1939)
                view_outputs_PGN = New DataView(outputData_J1939)
                view_inputs = New DataView(inputData_J1939)
                view_outputs = New DataView(outputData_J1939)

                ' Sorting by PGN, then source address, then position keeps every row of one
                ' received message together. It also fixes the first-seen order that decides list
                ' positions, message numbers and data offsets in the passes below.
                view_inputs_PGN.Sort = "PGN ASC,Source Address ASC,Data Position (1 is first one) ASC"
                ' Outputs sort on destination address instead. That is column 4, which the passes
                ' below read as PS for J1939 messages whose PF is under &HF0.
                view_outputs_PGN.Sort = "PGN ASC,Destination Address,Data Position (1 is first one) ASC"
            Case 1
                view_inputs_PGN = New DataView(inputData_CAN_11)
                view_outputs_PGN = New DataView(outputData_CAN_11)
                view_inputs = New DataView(inputData_CAN_11)
                view_outputs = New DataView(outputData_CAN_11)

                ' Plain CAN tables need only the identifier and the position to group and order
                ' the rows of one message.
                view_inputs_PGN.Sort = "CAN ID 11 ASC,Data Position (1 is first one) ASC"
                view_outputs_PGN.Sort = "CAN ID 11 ASC,Data Position (1 is first one) ASC"

            Case 2
                view_inputs_PGN = New DataView(inputData_CAN_29)
                view_outputs_PGN = New DataView(outputData_CAN_29)
                view_inputs = New DataView(inputData_CAN_29)
                view_outputs = New DataView(outputData_CAN_29)

                ' 29-bit rows sort on the full identifier, so rows sharing the top 13 bits sit
                ' together and appear in rising order of those bits.
                view_inputs_PGN.Sort = "CAN ID 29 ASC,Data Position (1 is first one) ASC"
                view_outputs_PGN.Sort = "CAN ID 29 ASC,Data Position (1 is first one) ASC"
        End Select

        ' The register passes only ever append slots and pad gaps forward, so rows must arrive
        ' with rising addresses; this sort gives that. Within one address, shorter rows come
        ' first.
        view_inputs.Sort = "Input Register Address ASC, Data Length (byte) ASC"
        view_outputs.Sort = "Holding Register Address ASC,Data Length (byte) ASC"

        Count_PS_inputs = 0
        Count_PF_inputs = 0
        Count_CANIDH13_inputs = 0

        ' First pass over received rows. It collects the distinct PS, PF and CANIDH13 values in
        ' first-seen order. Their positions become the three coordinates of each message's slot,
        ' so these lists must not be reordered before the frames are sent; frame 25 sends them as
        ' they stand.
        For i = 0 To view_inputs_PGN.Count - 1

            ' Column 2 holds the identifier (PGN or CAN ID) in all three table layouts, inputs and
            ' outputs alike.
            ID = CInt(view_inputs_PGN(i)(2))

            Select Case cmbCANMode.SelectedIndex
                Case 0

                    ' PS is bits 0-7 and PF bits 8-15 of the identifier. The J1939 lines after
                    ' this take identifier bits 16-17 into bits 8-9 and add column 3, the source
                    ' address, into the low byte. Example: ID &H1FEF1 with source &H20 gives PS
                    ' &HF1, PF &HFE and CANIDH13 &H100 Or &H20 = &H120.
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF

                    ''PRI + Reserved + Data Page (CANIDH13 = 3 bits PRI + 1 bit Reserved + 1 bit Data Page)
                    CANIDH13 = (ID >> 8) And &H300

                    ''Add Data Page + CANH last byte
                    CANIDH13 = CANIDH13 Or CInt(view_inputs_PGN(i)(3))


                ' 11-bit identifiers get no upper key. CANIDH13 is never assigned in this mode and
                ' keeps its initial 0, so every row shares CANIDH13 position 0 and the slot is
                ' decided by PF and PS alone.
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                ' For 29-bit identifiers the line after the comment keeps bits 16-28 as CANIDH13.
                ' Example: ID &H18FEF100 gives PS &H00, PF &HF1 and CANIDH13 &H18FE.
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    ''First 13 bit
                    CANIDH13 = (ID >> 16) And &H1FFF

            End Select

            ' The dedupe is a linear search over the values kept so far. A value not found is
            ' appended at the current count and the count grows; the first row goes straight in.
            ' With n distinct values a row costs up to n compares, and PS and PF inputs are bytes,
            ' so at most 256 each.
            If Count_PS_inputs = 0 Then
                PS_inputs(Count_PS_inputs) = PS
                Count_PS_inputs += 1
            Else
                ' Found_duplicate is shared by all three dedupes and every output dedupe, so it is
                ' cleared before each search.
                Found_duplicate = False
                For Index_Count_PS_inputs As Integer = 0 To Count_PS_inputs - 1
                    If PS = PS_inputs(Index_Count_PS_inputs) Then
                        Found_duplicate = True
                        Exit For
                    End If
                Next
                ' Appending at the current count keeps first-seen order. Every slot number
                ' computed later depends on these positions staying where they are.
                If Found_duplicate = False Then
                    PS_inputs(Count_PS_inputs) = PS
                    Count_PS_inputs += 1
                End If

            End If

            ' Same dedupe for PF. Example: rows with PF &HFE, &HF0, &HFE leave PF_inputs holding
            ' &HFE then &HF0 and Count_PF_inputs = 2, so &HF0 sits at position 1.
            If Count_PF_inputs = 0 Then
                PF_inputs(Count_PF_inputs) = PF
                Count_PF_inputs += 1
            Else
                Found_duplicate = False
                For Index_Count_PF_inputs As Integer = 0 To Count_PF_inputs - 1
                    If PF = PF_inputs(Index_Count_PF_inputs) Then
                        Found_duplicate = True
                        Exit For
                    End If
                Next
                If Found_duplicate = False Then
                    PF_inputs(Count_PF_inputs) = PF
                    Count_PF_inputs += 1
                End If

            End If

            ' Same dedupe for CANIDH13, in its own list, so the third coordinate has its own range
            ' independent of PF and PS.
            If Count_CANIDH13_inputs = 0 Then
                CANIDH13_inputs(Count_CANIDH13_inputs) = CANIDH13
                Count_CANIDH13_inputs += 1
            Else
                Found_duplicate = False
                For Index_Count_CANIDH13_inputs As Integer = 0 To Count_CANIDH13_inputs - 1
                    If CANIDH13 = CANIDH13_inputs(Index_Count_CANIDH13_inputs) Then
                        Found_duplicate = True
                        Exit For
                    End If
                Next
                If Found_duplicate = False Then
                    CANIDH13_inputs(Count_CANIDH13_inputs) = CANIDH13
                    Count_CANIDH13_inputs += 1
                End If

            End If


            ' A message's slot is CANIDH13 position × (PS count × PF count) + PF position × PS
            ' count + PS position, so the product of the three counts is the number of slots the
            ' layout needs. PGNInfo_inputs is reset and sent as 2048 slots, so anything more stops
            ' the run. Example: 4 CANIDH13 values, 16 PF and 40 PS give 2560 and fail. The test
            ' runs after every row, so the run stops at the first row that pushes the product past
            ' 2048.
            If Count_CANIDH13_inputs * Count_PF_inputs * Count_PS_inputs > 2048 Then
                MsgBox("Too many PGN/CAN ID for inputs Table")
                btnProgram.Enabled = True
                btnProgram2.Enabled = True
                DisconnectBut.Enabled = True
                Exit Sub
            End If
        Next

        'Find total number of PS PF for outputs tables
        Count_PS_outputs = 0
        ' Same three lists for transmitted rows. Its limit of 1024 matches the 1024
        ' PGNInfo_outputs slots reset and sent below.
        Count_PF_outputs = 0
        Count_CANIDH13_outputs = 0

        ' List pass over transmitted rows, in the same identifier order that the output merge and
        ' offset passes use later.
        For i = 0 To view_outputs_PGN.Count - 1
            ID = CInt(view_outputs_PGN(i)(2))
            Select Case cmbCANMode.SelectedIndex
                ' For J1939 outputs the test below reads PF through the &HFF00 mask. PF of &HF0 or
                ' more takes PS from the identifier's low byte; a smaller PF takes PS from column
                ' 4, the destination address. Example: PGN &HEF00 with destination &H25 gives PF
                ' &HEF and PS &H25, while PGN &HFEF1 gives PF &HFE and PS &HF1.
                Case 0
                    ''PDU2 format
                    If (ID And &HFF00) >= &HF000 Then
                        PS = ID And &HFF
                    Else
                        ''PDU1 format
                        PS = CInt(view_outputs_PGN(i)(4))
                    End If
                    ' The line after this keeps only identifier bits 16-17 as CANIDH13. Unlike the
                    ' input side, no address byte is added, so J1939 outputs that differ only in
                    ' destination share a CANIDH13 and differ in PS. Example: ID &H1FEF1 gives
                    ' CANIDH13 1.
                    PF = (ID >> 8) And &HFF
                    ''PRI + Reserved + Data Page (CANIDH13 = 3 bits PRI + 1 bit Reserved + 1 bit Data Page)
                    CANIDH13 = (ID >> 16) And &H3
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                ' 11- and 29-bit outputs derive their keys exactly as inputs do, so an identifier
                ' gives the same PF, PS and CANIDH13 in both directions, even though its list
                ' positions may differ.
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF

            End Select

            ' The output lists are independent of the input lists, so one byte value can sit at
            ' different positions on each side. The inverse tables and frames keep the two sides
            ' apart.
            If Count_PS_outputs = 0 Then
                PS_outputs(Count_PS_outputs) = PS
                Count_PS_outputs += 1
            Else
                Found_duplicate = False

                For Index_Count_PS_outputs As Integer = 0 To Count_PS_outputs - 1
                    If PS = PS_outputs(Index_Count_PS_outputs) Then
                        Found_duplicate = True
                        Exit For
                    End If
                Next

                If Found_duplicate = False Then
                    PS_outputs(Count_PS_outputs) = PS
                    Count_PS_outputs += 1
                End If

            End If

            If Count_PF_outputs = 0 Then
                PF_outputs(Count_PF_outputs) = PF
                Count_PF_outputs += 1
            Else
                Found_duplicate = False
                For Index_Count_PF_outputs As Integer = 0 To Count_PF_outputs - 1

                    If PF = PF_outputs(Index_Count_PF_outputs) Then
                        Found_duplicate = True
                        Exit For
                    End If

                Next

                If Found_duplicate = False Then
                    PF_outputs(Count_PF_outputs) = PF
                    Count_PF_outputs += 1
                End If

            End If

            If Count_CANIDH13_outputs = 0 Then
                CANIDH13_outputs(Count_CANIDH13_outputs) = CANIDH13
                Count_CANIDH13_outputs += 1
            Else
                Found_duplicate = False
                For Index_Count_CANIDH13_outputs As Integer = 0 To Count_CANIDH13_outputs - 1

                    If CANIDH13 = CANIDH13_outputs(Index_Count_CANIDH13_outputs) Then
                        Found_duplicate = True
                        Exit For
                    End If
                Next

                If Found_duplicate = False Then
                    CANIDH13_outputs(Count_CANIDH13_outputs) = CANIDH13
                    Count_CANIDH13_outputs += 1
                End If

            End If


            ' The product of the three output counts must fit the 1024 PGNInfo_outputs slots.
            ' Example: 1 CANIDH13 value, 8 PF and 130 PS give 1040 and stop the run.
            If Count_CANIDH13_outputs * Count_PF_outputs * Count_PS_outputs > 1024 Then
                MsgBox("Too many PGN/CAN ID for outputs Table")
                btnProgram.Enabled = True
                btnProgram2.Enabled = True
                DisconnectBut.Enabled = True
                Exit Sub
            End If
        Next

        ' Clears the 2048 input slots. Length and PGNArray_index become -1, the marker the next
        ' two passes test to tell a slot's first row from a repeat, and the value frames 0-7 send
        ' as FF FF. Input register offsets are set to -1 too, so any register no row fills reads
        ' as unused.
        For i = 0 To 2047

            PGNInfo_inputs(i).Length = -1

            PGNInfo_inputs(i).PGNArray_index = -1

            InputRegister(i).PGNArray_index = -1
        Next

        ' Merge pass, in the same row order as the list pass. It folds every row of a message into
        ' its slot. The first row of a slot numbers the message and links the number back to the
        ' slot; later rows only widen the byte end and narrow the period.
        For i = 0 To view_inputs_PGN.Count - 1

            ' Keys are recomputed exactly as in the list pass, so each one is a value that pass
            ' put into its list.
            ID = CInt(view_inputs_PGN(i)(2))
            Select Case cmbCANMode.SelectedIndex
                Case 0

                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 8) And &H300
                    ''Add Data Page + CANH last byte
                    CANIDH13 = CANIDH13 Or CInt(view_inputs_PGN(i)(3))
                    ' J1939 input columns: 3 is the source address, 4 the period and 5 the
                    ' position. The 11- and 29-bit tables have no address column, so period and
                    ' position sit one column lower.
                    LoopTime = CInt(view_inputs_PGN(i)(4))
                    DataLength = CInt(view_inputs_PGN(i)(5))
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    LoopTime = CInt(view_inputs_PGN(i)(3))
                    DataLength = CInt(view_inputs_PGN(i)(4))
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF
                    LoopTime = CInt(view_inputs_PGN(i)(3))
                    DataLength = CInt(view_inputs_PGN(i)(4))
            End Select

            ' Caps the period so it fits the two bytes frames 0-7 give it. Example: 70000 becomes
            ' 64500 and 500 stays 500.
            LoopTime = CInt(IIf(LoopTime > 64500, 64500, LoopTime))

            ''PS will not overlapped, because uniq one address only has 1 entry
            IndexFound_PS = GetIndex_Byte(PS_inputs, PS, Count_PS_inputs)
            ' The three list positions are looked up again for every row rather than carried over
            ' from the list pass. Rows of one message give the same three positions and so the
            ' same slot.
            IndexFound_PF = GetIndex_Byte(PF_inputs, PF, Count_PF_inputs)
            IndexFound = GetIndex_Ushort(CANIDH13_inputs, CANIDH13, Count_CANIDH13_inputs)

            ' A Length other than -1 means an earlier row of this run already opened the slot,
            ' since the reset set every slot to -1. Slot example: CANIDH13 position 1, PF position
            ' 2 and PS position 3, with 3 PF and 4 PS values, give 1 × 12 + 2 × 4 + 3 = 23.
            If PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).Length <> -1 Then
                ' A row ends at DataLength - 1 + column 1, and the slot keeps the largest end
                ' found. Example: DataLength 3 and column 1 = 4 give 6. Here DataLength is read
                ' from the same column that DataPosition reads in the register pass.
                PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).Length = IIf(PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).Length > (DataLength - 1 + CInt(view_inputs_PGN(i)(1))), PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).Length, (DataLength - 1 + CInt(view_inputs_PGN(i)(1))))

                ' Period merge. A stored 0 is replaced by the row's value, and otherwise the
                ' smaller non-zero value wins, so 0 acts as no period. Example: rows with 100, 0
                ' and 50 end at 50, and rows with 0 then 100 end at 100.
                If PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).UpdateTick <> 0 Then

                    If LoopTime <> 0 Then
                        PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).UpdateTick = IIf(PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).UpdateTick < LoopTime, PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).UpdateTick, (LoopTime))
                    End If

                Else
                    PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).UpdateTick = LoopTime
                End If
            Else
                ' First row for the slot. The byte end comes from this row alone, the slot takes
                ' the next message number as PGNTick_index, and PGNInfo_input_index_fromTick
                ' stores the link from that number back to the slot, which frames 20-21 send.
                ' Example: the third distinct message, landing in slot 23, gets PGNTick_index 2,
                ' and fromTick(2) = 23.
                PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).Length = DataLength - 1 + CInt(view_inputs_PGN(i)(1))
                PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNTick_index = Count_PGN20_inputs
                PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).UpdateTick = LoopTime
                ''this PGNinfo_inputs index will be pass to ARM for member PGNTick_index
                PGNInfo_input_index_fromTick(Count_PGN20_inputs) = ((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS)
                ' Only J1939 stores a per-message source address, taken from column 3 and indexed
                ' by message number. Frame 23 sends 2048 of these, one byte each.
                If cmbCANMode.SelectedIndex = 0 Then
                    SourceAddr_inputs(Count_PGN20_inputs) = CInt(view_inputs_PGN(i)(3))
                End If

                ' Both counters rise together, so Count_PGNInfo_inputs ends equal to the number of
                ' distinct received messages. It goes out in frame 24, bytes 16-17.
                Count_PGN20_inputs += 1
                Count_PGNInfo_inputs += 1
            End If
        Next
        ' Offset pass. Each message gets its byte offset in the received data area, in first-seen
        ' order: it takes the running counter, and the counter then advances by the message's
        ' Length. It must follow the merge pass, because Length is only final once every row of
        ' the message has been seen. Example: Lengths 8, 4 and 6 get offsets 0, 8 and 12, and the
        ' counter ends at 18.
        For i = 0 To view_inputs_PGN.Count - 1

            ID = CInt(view_inputs_PGN(i)(2))
            Select Case cmbCANMode.SelectedIndex
                Case 0
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 8) And &H300
                    ''Add Data Page + CANH last byte
                    CANIDH13 = CANIDH13 Or CInt(view_inputs_PGN(i)(3))
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF
            End Select

            ''PS will not overlapped, because uniq one address only has 1 entry
            IndexFound_PS = GetIndex_Byte(PS_inputs, PS, Count_PS_inputs)
            IndexFound_PF = GetIndex_Byte(PF_inputs, PF, Count_PF_inputs)
            IndexFound = GetIndex_Ushort(CANIDH13_inputs, CANIDH13, Count_CANIDH13_inputs)

            ' An offset of -1 means the slot has none yet, so only the first row of each message
            ' takes an offset and repeat rows pass over it.
            If PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index = -1 Then
                PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index = Count_PGN20Data_input_index
                ' The limit is tested on the offset just handed out, before the Length is added,
                ' so a message may start at 4095 at most.
                If Count_PGN20Data_input_index >= 4096 Then
                    MsgBox("Too many bytes needed for received PGN/CAN ID data, maximum 4096 bytes ")
                    btnProgram.Enabled = True
                    btnProgram2.Enabled = True
                    DisconnectBut.Enabled = True
                    Exit Sub
                End If
                ' The counter advances by the merged Length, the bytes from the message start to
                ' the end of its furthest item.
                Count_PGN20Data_input_index += PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).Length

            End If
        Next


        ' view_inputs is sorted by address, so row 0 holds the lowest input register address.
        ' Register slot k below stands for address First_Modbus_InputRegisterAddr + k, and the
        ' value goes out in frame 24, bytes 20-21.
        First_Modbus_InputRegisterAddr = CInt(view_inputs(0)(0))
        '' Fill Input register

        For i = 0 To view_inputs.Count - 1
            ' Register pass, in address order. It lays out one InputRegister slot per Modbus
            ' register. Each slot gets a byte offset into the received data area, with bit 14
            ' where the rules below choose it, plus the message slot it belongs to.
            ID = CInt(view_inputs(i)(2))
            Select Case cmbCANMode.SelectedIndex
                Case 0
                    ' Keys are recomputed a third time, now in register order. The lists are only
                    ' searched here, never changed.
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF

                    CANIDH13 = (ID >> 8) And &H300
                    ''Add Data Page + CANH last byte
                    CANIDH13 = CANIDH13 Or CInt(view_inputs(i)(3))

                    ' The position is read straight into DataPosition, from the same column the
                    ' merge pass read into DataLength: 5 for J1939, 4 otherwise.
                    DataPosition = CInt(view_inputs(i)(5))
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF

                    DataPosition = CInt(view_inputs(i)(4))

                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF

                    DataPosition = CInt(view_inputs(i)(4))
            End Select

            Modbus_Address = CInt(view_inputs(i)(0))
            ''Add non-used input register even though these input register not using.
            ''ink segment must store the input register sequence correctly otherwise ARM can't assign input  register  to a specific data posc.

            While CInt(Modbus_Address - First_Modbus_InputRegisterAddr) > Count_InputRegister
                ''perform add new input register
                InputRegister(Count_InputRegister).PGNArray_index = -1
                ' The loop pads with unused -1 slots until the next free slot matches this row's
                ' address. Example: with first address 100, a one-register row at 100 fills slot
                ' 0; a row at 103 then pads slots 1 and 2 and lands in slot 3.
                Count_InputRegister += 1
            End While

            ''change Count_InputRegister for real count, not index
            If Count_InputRegister >= 2048 Then
                ' Padding has brought the count to 2048, the number of input register slots reset
                ' above and sent in frames 12-15.
                MsgBox("Too big Input Registers range, maximum 2048")
                btnProgram.Enabled = True
                btnProgram2.Enabled = True
                DisconnectBut.Enabled = True
                Exit Sub
            End If


            ''PS will not overlapped, because uniq one address only has 1 entry
            IndexFound_PS = GetIndex_Byte(PS_inputs, PS, Count_PS_inputs)
            ' Several register rows of one message resolve to the same slot, so their offsets all
            ' count from that message's one data offset.
            IndexFound_PF = GetIndex_Byte(PF_inputs, PF, Count_PF_inputs)
            IndexFound = GetIndex_Ushort(CANIDH13_inputs, CANIDH13, Count_CANIDH13_inputs)

            ' Column 1 is the byte length, and integer division gives whole registers. Example: 8
            ' bytes give 4 and 1 byte gives 0. With 0, none of the three branches below writes an
            ' offset, so the slot keeps -1 from the reset, yet it still records its message slot
            ' and takes one register.
            num_of_regs_high = CInt(view_inputs(i)(1)) \ 2  ''second value on the right side is the changing unit

            ' One register: the offset points at the item's first byte. The flag is added only in
            ' 11- or 29-bit mode with cmbCANEndian index 1, and never for J1939. Example: message
            ' offset 40 and position 5 give 44 (&H2C), or &H402C in 11-bit mode with endian index
            ' 1.
            If num_of_regs_high = 1 Then
                ' A register's PGNArray_index is the byte offset of its data in the device's data
                ' area: the message start plus DataPosition - 1. Example: message at 16,
                ' position 3 gives 18. Bit 14 (&H4000) is the swap flag.
                InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs _
                                    ) + (IndexFound_PF * Count_PS_inputs) _
                                    + IndexFound_PS).PGNArray_index + DataPosition - 1

                ''If Modbus master big endian but cancard little endian, or Modbus master little endian but cancard big endian, then set high bit 14 its Index , meaning rxdata need to swap
                If cmbCANMode.SelectedIndex <> 0 Then
                    If cmbCANEndian.SelectedIndex = 1 Then
                        InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                    End If
                End If
            End If


            ' Two registers: J1939, and endian index 0 in the other modes, give the first register
            ' the item's second word; the loop further down then steps the second register back 2
            ' bytes to the first word. Example: J1939 with message offset 16 and position 1 gives
            ' registers 18 and 16.
            If num_of_regs_high = 2 Then
                '' not allow mix different endian in one input register end to another different endian in one input register

                If cmbCANMode.SelectedIndex = 0 Then
                    ''Add 2 here since we change num_of_regs_high to bytes
                    InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index + DataPosition - 1 + 2
                    ''dont need swap bit
                Else
                    If cmbCANMode.SelectedIndex <> 0 Then
                        If cmbCANEndian.SelectedIndex = 0 Then
                            ''Add 2 here since we change num_of_regs_high to bytes
                            InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index + DataPosition - 1 + 2
                            ''dont need swap bit
                        Else
                            ' Endian index 1 keeps the words in order and flags each one. Example:
                            ' message offset 16 and position 1 give &H4010, then &H4012 from the
                            ' loop.
                            InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                            InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                        End If
                    End If

                End If

            End If
            ' Three or more registers: every branch starts at the item's first byte with the flag
            ' set. The loop below adds 2 per register and keeps the flag, so the words go in order
            ' whatever the endian setting. The two J1939 endian branches write the same values.
            ' Example: message offset 100, position 1 and 6 bytes give &H4064, &H4066, &H4068.
            If num_of_regs_high >= 3 Then
                ''even quantity of data, swap data for odd register address number.
                If cmbCANMode.SelectedIndex = 0 Then
                    If cmbCANEndian.SelectedIndex = 0 Then
                        InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                        InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                    Else
                        InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                        InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                    End If
                Else
                    InputRegister(Count_InputRegister).PGNArray_index = PGNInfo_inputs((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                    InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                End If
            End If

            ''know where those data are located at.
            InputRegister(Count_InputRegister).PGNInfo_inputs_index = ((IndexFound * Count_PS_inputs * Count_PF_inputs) + (IndexFound_PF * Count_PS_inputs) + IndexFound_PS)
            ''Increase  array  of Input Register now.
            Count_InputRegister += 1
            ''change Count_InputRegister for real count, not index
            If Count_InputRegister >= 2048 Then
                ' The row's first register now holds its message slot in PGNInfo_inputs_index,
                ' which frames 12-15 send beside the offset, and the count has moved past it.
                ' Reaching 2048 here stops the run.
                MsgBox("Too big Input Registers range, maximum 2048")
                btnProgram.Enabled = True
                btnProgram2.Enabled = True
                DisconnectBut.Enabled = True
                Exit Sub
            End If


            ''This loop only operate when NumberOfRegister > 2
            If num_of_regs_high > 1 Then
                ' The remaining registers of a multi-register row. Each derives its offset from
                ' the slot just written and copies that slot's message slot. The bound is the
                ' register count minus one, so a 2-register row runs once and a 4-register row
                ' three times.
                For z As Integer = 1 To CInt(view_inputs(i)(1)) \ 2 - 1
                    If num_of_regs_high >= 3 Then
                        ''even quantity of data, swap data for odd register address number.
                        InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister - 1).PGNArray_index + 2
                        InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                    Else 'num_of_regs_high = 2
                        '' not allow mix different endian in one input register end to another different endian in one input register
                        If cmbCANMode.SelectedIndex = 0 Then
                            ' J1939 two-register case: the second register is 2 bytes before the
                            ' first, with no flag, so together they read the words in reverse.
                            InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister - 1).PGNArray_index - 2
                            ''dont need swap bit
                        Else
                            If cmbCANEndian.SelectedIndex = 0 Then
                                InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister - 1).PGNArray_index - 2
                                ''dont need swap bit

                            Else
                                ' Endian index 1 two-register case: the second register is 2 bytes
                                ' after the first, with the flag, matching the order set for the
                                ' first register.
                                InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister - 1).PGNArray_index + 2
                                InputRegister(Count_InputRegister).PGNArray_index = InputRegister(Count_InputRegister).PGNArray_index Or &H4000
                            End If
                        End If
                    End If
                    ' Every register of one row points at the same message slot as the row's first
                    ' register.
                    InputRegister(Count_InputRegister).PGNInfo_inputs_index = InputRegister(Count_InputRegister - 1).PGNInfo_inputs_index
                    ''Increase  array  of Input Register now.
                    Count_InputRegister += 1
                    ''change Count_InputRegister for real count, not index
                    If Count_InputRegister >= 2048 Then
                        ' Tested after each added register, so a long row stops the run at the
                        ' register that reaches 2048.
                        MsgBox("Too big Input Registers range, maximum 2048")
                        btnProgram.Enabled = True
                        btnProgram2.Enabled = True
                        DisconnectBut.Enabled = True
                        Exit Sub
                    End If
                Next

            End If
        Next

        ''Check if there CAN IDs inputs table came out equal outputs table, then report error
        If cmbCANMode.SelectedIndex <> 0 Then

            ' For 11- and 29-bit modes only, one CAN ID may not appear in both tables; J1939 skips
            ' this test. Each output row is compared with every input row, so the cost is outputs
            ' × inputs compares.
            For i = 0 To view_outputs.Count - 1

                ' Reset for each output row, so the message below reflects only this row's
                ' matches.
                Same_Uniq_ID_Input_Output_Table = False

                ID = CInt(view_outputs(i)(2))
                For temp_index As Integer = 0 To view_inputs.Count - 1
                    ' Every input row with a matching ID gets its ID cell coloured, not only the
                    ' first, and tab 1 is shown.
                    If ID = CInt(view_inputs(temp_index)(2)) Then
                        Same_Uniq_ID_Input_Output_Table = True
                        TabMap.SelectedIndex = 1

                        ' The views are in address order and the grids in
                        ' their own, so each grid row is found by its table row.
                        Dim inputRow As DataRow = view_inputs(temp_index).Row
                        dgvOutputTable.Rows.Cast(Of DataGridViewRow).First(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView).Row Is view_outputs(i).Row).Cells(2).Style.BackColor = Color.Yellow
                        dgvInputTable.Rows.Cast(Of DataGridViewRow).First(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView).Row Is inputRow).Cells(2).Style.BackColor = Color.Yellow

                    End If

                Next

                ' The run stops at the first output row with any match. Later output rows are
                ' neither checked nor coloured, so one click may reveal only part of the clashes.
                If Same_Uniq_ID_Input_Output_Table Then
                    MsgBox("Please check Yellow color Cells which have the same CAN ID for both input registers and holding registers map table" & vbCrLf & "Please click De-Highlight button after correct all errors")
                    btnProgram.Enabled = True
                    btnProgram2.Enabled = True
                    DisconnectBut.Enabled = True
                    Exit Sub
                End If


            Next

        End If

        ''For prepare tx PGN20Data_output_index
        For i = 0 To 1023

            ' Same reset for the 1024 output slots and holding registers: -1 again marks an
            ' unopened slot and an unused register.
            PGNInfo_outputs(i).Length = -1

            PGNInfo_outputs(i).PGNArray_index = -1
            OutputRegister(i).PGNArray_index = -1
        Next

        ' Merge pass for transmitted rows, as for received rows, with two J1939 differences.
        ' Column 3 is the priority, and the Length field carries that priority in bits 12-14 next
        ' to the byte end in bits 0-11.
        For i = 0 To view_outputs_PGN.Count - 1

            ID = CInt(view_outputs_PGN(i)(2))
            Select Case cmbCANMode.SelectedIndex
                Case 0
                    ''PDU2 format
                    If (ID And &HFF00) >= &HF000 Then
                        PS = ID And &HFF
                    Else
                        ''PDU1 format 
                        PS = CInt(view_outputs_PGN(i)(4))
                    End If
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H3 ''include priority and  reserved bit
                    ' J1939 output columns: 3 priority, 4 destination, 5 period, 6 position. The
                    ' 11- and 29-bit tables use 3 for the period and 4 for the position, as on the
                    ' input side.
                    LoopTime = CInt(view_outputs_PGN(i)(5))
                    DataLength = CInt(view_outputs_PGN(i)(6))

                    Priority = CInt(view_outputs_PGN(i)(3))
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    LoopTime = CInt(view_outputs_PGN(i)(3))
                    DataLength = CInt(view_outputs_PGN(i)(4))
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF
                    LoopTime = CInt(view_outputs_PGN(i)(3))
                    DataLength = CInt(view_outputs_PGN(i)(4))

            End Select
            LoopTime = CInt(IIf(LoopTime > 64500, 64500, LoopTime))

            ''PS will not overlapped, because uniq one address only has 1 entry
            IndexFound_PS = GetIndex_Byte(PS_outputs, PS, Count_PS_outputs)
            ''GetIndex_Byte function will give the index location for input entry if found
            ''AND  give -1 if indexFound not found
            IndexFound_PF = GetIndex_Byte(PF_outputs, PF, Count_PF_outputs)
            ' Keys come from the same rows by the same rules as the output list pass, so each key
            ' is a value that pass stored.
            IndexFound = GetIndex_Ushort(CANIDH13_outputs, CANIDH13, Count_CANIDH13_outputs)

            ' Repeat row. 11- and 29-bit modes keep the larger byte end, as the input merge does.
            If PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length <> -1 Then
                If cmbCANMode.SelectedIndex <> 0 Then
                    PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length = IIf(PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length > (DataLength - 1 + CInt(view_outputs_PGN(i)(1))), PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length, (DataLength - 1 + CInt(view_outputs_PGN(i)(1))))
                Else
                    ''J1939

                    Temp = (PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length)
                    ' J1939 repeat row: only the low 12 bits are compared and widened, and bits
                    ' 12-14 go back unchanged, so the priority of the slot's first row is kept and
                    ' later rows' priorities are ignored. Example: stored &H6008 (priority 6, end
                    ' 8) and a row ending at 10 give &H600A.
                    LengthLowBits = (Temp And &HFFF)

                    LengthLowBits = IIf(LengthLowBits > (DataLength - 1 + CInt(view_outputs_PGN(i)(1))), LengthLowBits, (DataLength - 1 + CInt(view_outputs_PGN(i)(1))))
                    Temp = Temp And &H7000
                    PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length = Temp Or LengthLowBits
                End If

                ' Period merge, identical to the input side: 0 stands for none, and the smallest
                ' non-zero period wins.
                If PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).UpdateTick <> 0 Then
                    If LoopTime <> 0 Then
                        PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).UpdateTick = IIf(PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).UpdateTick < LoopTime, PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).UpdateTick, LoopTime)
                    End If
                Else
                    PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).UpdateTick = LoopTime
                End If
            Else
                If cmbCANMode.SelectedIndex = 0 Then
                    ' First J1939 row: the priority's low 3 bits are shifted into bits 12-14 and
                    ' the byte end is added. Example: priority 6, position 1 and length 8 give 6
                    ' << 12 = &H6000, plus 8 = &H6008.
                    PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length = ((Priority And &H7) << 12)

                    PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length + DataLength - 1 + CInt(view_outputs_PGN(i)(1))
                Else
                    ' First 11- or 29-bit row: a plain byte end with no upper bits.
                    PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length = DataLength - 1 + CInt(view_outputs_PGN(i)(1))
                End If

                ' Message numbering and the reverse link work as on the input side.
                ' PGNInfo_output_index_fromTick goes out in frame 22.
                PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNTick_index = Count_PGN5_outputs

                PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).UpdateTick = LoopTime
                PGNInfo_output_index_fromTick(Count_PGN5_outputs) = ((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS)

                ' Both output counters rise together. Count_PGNInfo_outputs goes out in frame 24,
                ' bytes 26-27.
                Count_PGN5_outputs += 1
                Count_PGNInfo_outputs += 1
            End If
        Next

        ' Offset pass for transmitted messages. The counter advances by Length And &HFFF, so J1939
        ' priority bits are not counted as bytes. Example: Lengths &H6008 and &H3004 give offsets
        ' 0 and 8, and the counter ends at 12.
        For i = 0 To view_outputs_PGN.Count - 1

            ID = CInt(view_outputs_PGN(i)(2))
            Select Case cmbCANMode.SelectedIndex
                Case 0

                    ''PDU2 format
                    If (ID And &HFF00) >= &HF000 Then
                        PS = ID And &HFF
                    Else
                        ''PDU1 format 
                        PS = CInt(view_outputs_PGN(i)(4))
                    End If
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H3 ''include priority and  reserved bit
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF

            End Select

            'PS will not overlapped, because uniq one address only has 1 entry
            IndexFound_PS = GetIndex_Byte(PS_outputs, PS, Count_PS_outputs)
            IndexFound_PF = GetIndex_Byte(PF_outputs, PF, Count_PF_outputs)
            IndexFound = GetIndex_Ushort(CANIDH13_outputs, CANIDH13, Count_CANIDH13_outputs)

            If PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index = -1 Then
                PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index = Count_PGN5Data_output_index
                ' As for inputs, the start offset is tested before the Length is added, here
                ' against 2048.
                If Count_PGN5Data_output_index >= 2048 Then
                    MsgBox("Too many bytes needed for transmitted PGN/CAN ID data, maximum 2048 bytes ")

                    btnProgram.Enabled = True
                    btnProgram2.Enabled = True
                    DisconnectBut.Enabled = True
                    Exit Sub
                End If
                ' The mask keeps bits 0-11. 11- and 29-bit Lengths have no upper bits, so for them
                ' it changes nothing.
                Count_PGN5Data_output_index += PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).Length And &HFFF
            End If
        Next


        ' Lowest holding register address, thanks to the address sort. Slot k stands for this
        ' address + k, and the value goes out in frame 24, bytes 30-31.
        First_Modbus_HoldingRegisterAddr = CInt(view_outputs(0)(0))
        '' Fill Holding Register

        For i = 0 To view_outputs.Count - 1
            ' Holding register pass. It mirrors the input register pass, with a 1024-slot limit
            ' and the J1939 output columns.
            ID = CInt(view_outputs(i)(2))
            Select Case cmbCANMode.SelectedIndex
                Case 0
                    ''PDU2 format
                    If (ID And &HFF00) >= &HF000 Then
                        PS = ID And &HFF
                        CANID = ((ID And &HFFFF))
                    Else
                        ''PDU1 format
                        PS = CInt(view_outputs(i)(4))
                        CANID = (ID And &HFF00) Or PS
                    End If
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H3 ''include priority and  reserved bit
                    ' Column 6 is the J1939 output position, the same column the output merge pass
                    ' read as DataLength.
                    DataPosition = CInt(view_outputs(i)(6))
                    Priority = CInt(view_outputs(i)(3))
                Case 1
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    DataPosition = CInt(view_outputs(i)(4))
                    CANID = ((ID And &HFFFF))
                Case 2
                    PS = ID And &HFF
                    PF = (ID >> 8) And &HFF
                    CANIDH13 = (ID >> 16) And &H1FFF
                    DataPosition = CInt(view_outputs(i)(4))
                    CANID = ((ID And &HFFFF))
            End Select
            Modbus_Address = CInt(view_outputs(i)(0))

            ''Add non-used holding register even though these holding register not using.
            ''holding segment must store the holding register sequence correctly otherwise ARM can't assign holding register to a specific data posc.

            While CInt(Modbus_Address - First_Modbus_HoldingRegisterAddr) > Count_OutputRegister
                ''perform add new holding register
                OutputRegister(Count_OutputRegister).PGNArray_index = -1
                ' Padding works as for input registers: unused -1 slots are appended until slot k
                ' matches address First_Modbus_HoldingRegisterAddr + k.
                Count_OutputRegister += 1
            End While
            ''change Count_OutputRegister for real count, not index
            If Count_OutputRegister >= 1024 Then
                ' Holding registers are limited to the 1024 slots reset above and sent in frames
                ' 16-17.
                MsgBox("Too big holding Registers range, maximum 1024 ")
                btnProgram.Enabled = True
                btnProgram2.Enabled = True
                DisconnectBut.Enabled = True
                Exit Sub
            End If

            'PS will not overlapped, because uniq one address only has 1 entry
            IndexFound_PS = GetIndex_Byte(PS_outputs, PS, Count_PS_outputs)
            IndexFound_PF = GetIndex_Byte(PF_outputs, PF, Count_PF_outputs)
            IndexFound = GetIndex_Ushort(CANIDH13_outputs, CANIDH13, Count_CANIDH13_outputs)

            ' Register count from the byte length, as on the input side. A 1-byte row gives 0 and
            ' none of the three branches below writes its offset.
            num_of_regs_high = CInt(view_outputs(i)(1)) \ 2  ''second value on the right side is the changing unit

            ' One register: message offset + position - 1, flagged only in 11- or 29-bit mode with
            ' cmbCANEndian index 1. Example: J1939 with message offset 8 and position 2 gives 9,
            ' with no flag.
            If num_of_regs_high = 1 Then
                OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS _
                                                ).PGNArray_index + DataPosition - 1
                ''If Modbus master big endian but cancard little endian, or Modbus master little endian but cancard big endian, then set high bit 14 its Index , meaning rxdata need to swap
                If cmbCANMode.SelectedIndex <> 0 Then
                    If cmbCANEndian.SelectedIndex = 1 Then
                        OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                    End If
                End If
            End If
            ' Two registers: J1939, and endian index 0 in the other modes, start at the second
            ' word and step back; endian index 1 starts at the first word, flagged, and steps
            ' forward. Example: 11-bit, endian 0, message offset 20 and position 1 give 22, then
            ' 20.
            If num_of_regs_high = 2 Then
                If cmbCANMode.SelectedIndex = 0 Then
                    OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index + DataPosition - 1 + 2
                Else
                    If cmbCANEndian.SelectedIndex = 0 Then
                        ''Add 2 here since we change num_of_regs_high to bytes
                        OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index + DataPosition - 1 + 2
                    Else
                        OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                        OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                    End If
                End If

            End If
            ' Three or more registers: every branch writes the first-byte offset with the flag,
            ' and the loop below steps forward by 2 with the flag.
            If num_of_regs_high >= 3 Then
                ''even quantity of data, swap data for odd register address number.
                If cmbCANMode.SelectedIndex = 0 Then
                    OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                    OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                Else
                    If cmbCANEndian.SelectedIndex = 0 Then
                        OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                        OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                    Else
                        OutputRegister(Count_OutputRegister).PGNArray_index = PGNInfo_outputs((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS).PGNArray_index + DataPosition - 1
                        OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                    End If
                End If

            End If

            ''know where those data are located at.
            OutputRegister(Count_OutputRegister).PGNInfo_outputs_index = ((IndexFound * Count_PS_outputs * Count_PF_outputs) + (IndexFound_PF * Count_PS_outputs) + IndexFound_PS)

            ''Increase  array  of Holding Register now.
            Count_OutputRegister += 1

            ''change Count_OutputRegister for real count, not index
            If Count_OutputRegister >= 1024 Then
                ' As on the input side, reaching 1024 after the row's first register stops the
                ' run. Each slot records its message slot in PGNInfo_outputs_index, which frames
                ' 16-17 send beside the offset.
                MsgBox("Too big holding Registers range, maximum 1024 ")
                btnProgram.Enabled = True
                btnProgram2.Enabled = True
                DisconnectBut.Enabled = True
                Exit Sub
            End If


            ''This loop only operate when NumberOfRegister > 2

            If num_of_regs_high > 1 Then
                ' Runs num_of_regs_high - 1 times, the same count the input side writes as column
                ' 1 \ 2 - 1.
                For z As Integer = 1 To num_of_regs_high - 1
                    If num_of_regs_high >= 3 Then
                        ''even quantity of data, swap data for odd register address number.
                        OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister - 1).PGNArray_index + 2
                        OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                    Else
                        ''num_of_regs_high = 2
                        If cmbCANMode.SelectedIndex = 0 Then
                            ' J1939 two-register case: the second register is 2 bytes before the
                            ' first, with no flag.
                            OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister - 1).PGNArray_index - 2
                        Else
                            If cmbCANEndian.SelectedIndex = 0 Then
                                OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister - 1).PGNArray_index - 2

                            Else
                                ' Endian index 1 two-register case: the second register is 2 bytes
                                ' after the first, flagged.
                                OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister - 1).PGNArray_index + 2
                                OutputRegister(Count_OutputRegister).PGNArray_index = OutputRegister(Count_OutputRegister).PGNArray_index Or &H4000
                            End If
                        End If
                    End If
                    ' The extra registers share the row's message slot.
                    OutputRegister(Count_OutputRegister).PGNInfo_outputs_index = OutputRegister(Count_OutputRegister - 1).PGNInfo_outputs_index
                    ''Increase  array  of Holding Register now.
                    Count_OutputRegister += 1
                    ''change Count_OutputRegister for real count, not index
                    If Count_OutputRegister >= 1024 Then
                        MsgBox("Too big holding Registers range, maximum 1024 ")
                        btnProgram.Enabled = True
                        btnProgram2.Enabled = True
                        DisconnectBut.Enabled = True
                        Exit Sub
                    End If
                Next

            End If

        Next

        ' The two configuration bytes below are built from CommuParam fields right after this
        ' call, so the call has to stay ahead of them.
        Form2Param()  ''Call input data to parameter

        ' Packs three settings into one byte: RS-485 baud in bits 0-2, CAN baud from bit 3, parity
        ' from bit 6. Example: baud 1, CAN baud 2 and parity 2 give 1 + 16 + 128 = 145. Sent as
        ' frame 24, byte 0.
        Config_BaudRate_Parity = CommuParam.RS485NewBaudrate Or (CommuParam.CANBaudrate << 3) Or (CommuParam.NewParity << 6)
        ' Packs the mode byte: stop bit at bit 0, RS-485 mode from bit 1, CAN endian from bit 2,
        ' CAN mode from bit 3, address claim (1 when enabled) at bit 5, physical port mode from
        ' bit 6. << binds tighter than Or, so the unbracketed terms are shifted before they are
        ' combined. Example: stop 1, mode 0, endian 1, CAN mode 2, claim on and port 0 give 1 + 4
        ' + 16 + 32 = 53. Sent as frame 24, byte 1.
        Config_Mode = CommuParam.NewStopBit Or CommuParam.RS485NewMode << 1 Or (CommuParam.CANDataEndian << 2) Or (CommuParam.CANMode << 3) Or (IIf(CommuParam.EnableJ1939AdrClaim, 1, 0) << 5) Or (CommuParam.PhysicalPortMode << 6)

        ' Builds 256-entry inverse tables, so a PF or PS byte can be turned into its list position
        ' by one index. Entry v is the position of byte value v in that list, and frame 24 treats
        ' -1 as not found. Example: PF_inputs holding &HFE then &HF0 makes Invert_PF_inputs(&HF0)
        ' = 1.
        For i = 0 To 255
            ''Page 1
            Invert_PS_num = GetIndex_Byte(PS_inputs, i, Count_PS_inputs)
            Invert_PF_num = GetIndex_Byte(PF_inputs, i, Count_PF_inputs)
            Invert_PS_inputs(i) = Invert_PS_num
            Invert_PF_inputs(i) = Invert_PF_num

            ' The output tables are built from the output lists, so one byte value may map to
            ' different positions on each side.
            Invert_PS_num = GetIndex_Byte(PS_outputs, i, Count_PS_outputs)
            Invert_PF_num = GetIndex_Byte(PF_outputs, i, Count_PF_outputs)
            Invert_PS_outputs(i) = Invert_PS_num
            Invert_PF_outputs(i) = Invert_PF_num
        Next

        ''copy to invert_CANIDH13_inputs 
        For i = 0 To 2047

            ''Page 0
            Invert_CANIDH13_inputs(i) = GetIndex_Ushort(CANIDH13_inputs, CANIDH13_inputs(0) + i, Count_CANIDH13_inputs)

        Next

        '''''''''''''Start to program ARM'''''''''''''''''''''''''''''''''''''''''''''''

        ProgressMaximum = StatusProgress.Maximum
        ' The exit label restores the bar's previous Maximum. The new Maximum is 29 frames × 2048
        ' bytes.
        StatusProgress.Maximum = (29) * 2048
        ' The bar starts at 1 out of the 29 × 2048 Maximum. It is shown for the transfer and
        ' hidden again at the exit label.
        StatusProgress.Value = 1
        StatusProgress.Visible = True

        ''Modbus prepare frame send ok, add and  verify it can receive data or not if not give out error and exit.
        SerialPort1.ReadTimeout = 300

        ' New Byte(8) gives a nine-byte request buffer; the reply buffer holds 257 bytes.
        RequestData = New Byte(8) {}
        ResponseData = New Byte(256) {}

        ' A Byte is enough, because the retry loops only count 0 to 4.
        Dim retry_count As Byte
        ' The command writes value 1 to register 9100 when cmbCurrentModbusMode index is 0, and to
        ' 49100 otherwise. The 6 given to both the builder and the checker is the Modbus
        ' write-single-register function. The returned length is how many request bytes are
        ' written.
        If cmbCurrentModbusMode.SelectedIndex = 0 Then
            LenReceived = Prepare_ModbusRequestData(RequestData, Convert.ToByte(Me.txtCurrentModbusAddr.Text), 6, 9100, 1)
        Else
            LenReceived = Prepare_ModbusRequestData(RequestData, Convert.ToByte(Me.txtCurrentModbusAddr.Text), 6, 49100, 1)
        End If
        ' Both port buffers are emptied first, so the reply read below can hold only bytes that
        ' arrived after this request.
        SerialPort1.DiscardInBuffer()
        SerialPort1.DiscardOutBuffer()
        SerialPort1.Write(RequestData, 0, LenReceived)
        ' After a fixed 100 ms wait, the loop takes only bytes already buffered, calling ReadByte
        ' while BytesToRead is above 0. A reply that arrives after the wait is not read, and the
        ' attempt counts as failed.
        Threading.Thread.Sleep(100)
        LenReceived = 0
        Do While SerialPort1.BytesToRead > 0
            ResponseData(LenReceived) = CByte(SerialPort1.ReadByte)
            LenReceived += 1
        Loop
        ' A reply counts when more than one byte came back and VerifyModbusResponse accepts it for
        ' this address and function 6. The empty Then branch just moves on.
        If LenReceived > 1 AndAlso VerifyModbusResponse(ResponseData, LenReceived, Convert.ToByte(Me.txtCurrentModbusAddr.Text), 6) Then

        Else
            ' On failure, the same command is sent once more with the two register addresses
            ' swapped: 49100 for index 0, 9100 otherwise.
            If cmbCurrentModbusMode.SelectedIndex = 0 Then
                LenReceived = Prepare_ModbusRequestData(RequestData, Convert.ToByte(Me.txtCurrentModbusAddr.Text), 6, 49100, 1)
            Else
                LenReceived = Prepare_ModbusRequestData(RequestData, Convert.ToByte(Me.txtCurrentModbusAddr.Text), 6, 9100, 1)
            End If
            SerialPort1.DiscardInBuffer()
            SerialPort1.DiscardOutBuffer()
            SerialPort1.Write(RequestData, 0, LenReceived)
            Threading.Thread.Sleep(100)
            LenReceived = 0
            Do While SerialPort1.BytesToRead > 0
                ResponseData(LenReceived) = CByte(SerialPort1.ReadByte)
                LenReceived += 1
            Loop

            If LenReceived > 1 AndAlso VerifyModbusResponse(ResponseData, LenReceived, Convert.ToByte(Me.txtCurrentModbusAddr.Text), 6) Then

            Else
                ' Both attempts failed. The exit label re-enables the buttons and hides the
                ' progress bar.
                MsgBox("Fail to send program command. Please check RS485 current address, Current Baudrate/Parity/StopBit/rs485Mode")
                GoTo ExitAndEnableButton
            End If
        End If
        ' An 800 ms pause separates the accepted command from the first frame.
        Threading.Thread.Sleep(800)


        ' ReDim (256 * 8) gives indices 0-2048. Each frame fills at most bytes 0-2047, which is
        ' 2048 bytes.
        ReDim transmitBuf((256 * 8))

        retry_count = 0
        ' Frame 0 holds input message slots 0-255, 8 bytes each, all little-endian: bytes 0-1 data
        ' offset, 2-3 message number, 4-5 period, 6-7 Length. A -1 offset or Length goes out as FF
        ' FF. Slot s sits at bytes 8s to 8s + 7. Example: slot 5 fills bytes 40-47.
        For Count_ProgTx = 0 To 255

            If PGNInfo_inputs(Count_ProgTx + 0).PGNArray_index = -1 Then
                transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                transmitBuf((Count_ProgTx * 8) + 1) = &HFF
            Else
                transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 0).PGNArray_index) And &HFF
                transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 0).PGNArray_index) >> 8) And &HFF
            End If

            ' Bytes 2-3 carry the message number the merge pass gave this slot; frames 20-21 map
            ' that number back to the slot.
            transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 0).PGNTick_index) And &HFF
            transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 0).PGNTick_index) >> 8) And &HFF

            ' Bytes 4-5 carry the merged period, at most 64500 after the cap, so it fits 16 bits.
            transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 0).UpdateTick) And &HFF
            transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 0).UpdateTick) >> 8) And &HFF

            '' length/data length/expect data size
            If PGNInfo_inputs(Count_ProgTx + 0).Length = -1 Then
                transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                transmitBuf((Count_ProgTx * 8) + 7) = &HFF
            Else
                ' Bytes 6-7 carry the slot's byte end from its start, the same amount the offset
                ' pass advanced past it.
                transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 0).Length) And &HFF
                transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 0).Length) >> 8) And &HFF
            End If

        Next

        ' Up to four tries. A True return leaves the loop with retry_count at 0-3, while four
        ' failures leave it at 4, which the test below reads as failure. The second argument is
        ' the frame number, 0 to 28 in order.
        For retry_count = 0 To 3
            If TransmitOneFrame(transmitBuf, 0, Program_Finished) Then
                Exit For
            End If
        Next
        ' retry_count exceeds 3 only after four failed tries. The messages number frames from 1,
        ' so frame 0 is called the first 2048 bytes.
        If retry_count > 3 Then
            MsgBox("Fail to program in the first 2048 bytes")
            GoTo ExitAndEnableButton
        Else
            ' Program_Finished True after this frame ends the run here with Success. Otherwise the
            ' next frame is built. Every later frame repeats this build, try and check pattern one
            ' nesting level deeper.
            If Program_Finished = True Then
                MsgBox("Success!")
            Else
                retry_count = 0

                ' Frame 1 holds input slots 256-511, in the same 8-byte layout. Entry n here is
                ' slot 256 + n. Example: slot 300 is entry 44, bytes 352-359.
                For Count_ProgTx = 0 To 255

                    If PGNInfo_inputs(Count_ProgTx + 256).PGNArray_index = -1 Then
                        transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                        transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                    Else
                        transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 256).PGNArray_index) And &HFF
                        transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 256).PGNArray_index) >> 8) And &HFF
                    End If

                    transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 256).PGNTick_index) And &HFF
                    transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 256).PGNTick_index) >> 8) And &HFF

                    transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 256).UpdateTick) And &HFF
                    transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 256).UpdateTick) >> 8) And &HFF

                    '' length/data length/expect data size
                    If PGNInfo_inputs(Count_ProgTx + 256).Length = -1 Then
                        transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                        transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                    Else
                        transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 256).Length) And &HFF
                        transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 256).Length) >> 8) And &HFF
                    End If
                Next

                ' Frame 1 is sent only after frame 0 went through and did not set
                ' Program_Finished.
                For retry_count = 0 To 3
                    If TransmitOneFrame(transmitBuf, 1, Program_Finished) Then
                        Exit For
                    End If
                Next
                ' All four tries of frame 1 failed. Nothing after it is sent, and the exit label
                ' restores the buttons and the bar.
                If retry_count > 3 Then
                    MsgBox("Fail to program in the second 2048 bytes")
                    GoTo ExitAndEnableButton
                Else
                    If Program_Finished = True Then
                        MsgBox("Success!")
                    Else
                        retry_count = 0

                        ' Frame 2 holds input slots 512-767. Example: slot 600 is entry 88, bytes
                        ' 704-711.
                        For Count_ProgTx = 0 To 255

                            If PGNInfo_inputs(Count_ProgTx + 512).PGNArray_index = -1 Then
                                transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                            Else
                                transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 512).PGNArray_index) And &HFF
                                transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 512).PGNArray_index) >> 8) And &HFF
                            End If

                            transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 512).PGNTick_index) And &HFF
                            transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 512).PGNTick_index) >> 8) And &HFF

                            transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 512).UpdateTick) And &HFF
                            transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 512).UpdateTick) >> 8) And &HFF

                            '' length/data length/expect data size
                            If PGNInfo_inputs(Count_ProgTx + 512).Length = -1 Then
                                transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                            Else
                                transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 512).Length) And &HFF
                                transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 512).Length) >> 8) And &HFF
                            End If
                        Next

                        ' Frame 2 carries the third quarter of the first 1024 input slots. It goes
                        ' out whatever the slot counts are, since unopened slots still send FF FF
                        ' offsets and Lengths.
                        For retry_count = 0 To 3
                            If TransmitOneFrame(transmitBuf, 2, Program_Finished) Then
                                Exit For
                            End If
                        Next
                        If retry_count > 3 Then
                            MsgBox("Fail to program in the third 2048 bytes")
                            GoTo ExitAndEnableButton
                        Else
                            ' Success after frame 2 skips frames 3-28 and falls through the nested
                            ' Ifs to the exit label.
                            If Program_Finished = True Then
                                MsgBox("Success!")
                            Else
                                retry_count = 0

                                ' Frame 3 holds input slots 768-1023. Example: slot 1000 is entry
                                ' 232, bytes 1856-1863.
                                For Count_ProgTx = 0 To 255

                                    If PGNInfo_inputs(Count_ProgTx + 768).PGNArray_index = -1 Then
                                        transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                        transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                    Else
                                        transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 768).PGNArray_index) And &HFF
                                        transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 768).PGNArray_index) >> 8) And &HFF
                                    End If

                                    transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 768).PGNTick_index) And &HFF
                                    transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 768).PGNTick_index) >> 8) And &HFF

                                    transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 768).UpdateTick) And &HFF
                                    transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 768).UpdateTick) >> 8) And &HFF

                                    '' length/data length/expect data size
                                    If PGNInfo_inputs(Count_ProgTx + 768).Length = -1 Then
                                        transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                        transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                    Else
                                        transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 768).Length) And &HFF
                                        transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 768).Length) >> 8) And &HFF
                                    End If
                                Next


                                ' After frame 3, input slots 0-1023 have been sent. The product
                                ' limit allowed up to 2048 slots, so frames 4-7 follow even when
                                ' they hold only unopened slots.
                                For retry_count = 0 To 3
                                    If TransmitOneFrame(transmitBuf, 3, Program_Finished) Then
                                        Exit For
                                    End If
                                Next
                                ' The message counts from 1, so frame 3 is the fourth.
                                If retry_count > 3 Then
                                    MsgBox("Fail to program in the 4th 2048 bytes")
                                    GoTo ExitAndEnableButton
                                Else
                                    If Program_Finished = True Then
                                        MsgBox("Success!")
                                    Else
                                        retry_count = 0

                                        ' Frame 4 holds input slots 1024-1279. Example: slot 1100
                                        ' is entry 76, bytes 608-615.
                                        For Count_ProgTx = 0 To 255

                                            If PGNInfo_inputs(Count_ProgTx + 1024).PGNArray_index = -1 Then
                                                transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                            Else
                                                transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 1024).PGNArray_index) And &HFF
                                                transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 1024).PGNArray_index) >> 8) And &HFF
                                            End If

                                            transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 1024).PGNTick_index) And &HFF
                                            transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 1024).PGNTick_index) >> 8) And &HFF

                                            transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 1024).UpdateTick) And &HFF
                                            transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 1024).UpdateTick) >> 8) And &HFF

                                            '' length/data length/expect data size
                                            If PGNInfo_inputs(Count_ProgTx + 1024).Length = -1 Then
                                                transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                            Else
                                                transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 1024).Length) And &HFF
                                                transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 1024).Length) >> 8) And &HFF
                                            End If
                                        Next


                                        ' Frame number 4. Slots past the last computed one, up to
                                        ' the product of the counts, all still carry -1 here.
                                        For retry_count = 0 To 3
                                            If TransmitOneFrame(transmitBuf, 4, Program_Finished) Then
                                                Exit For
                                            End If
                                        Next
                                        If retry_count > 3 Then
                                            MsgBox("Fail to program in the 5th 2048 bytes")
                                            GoTo ExitAndEnableButton
                                        Else
                                            If Program_Finished = True Then
                                                MsgBox("Success!")
                                            Else
                                                retry_count = 0

                                                ' Frame 5 holds input slots 1280-1535. Example: slot
                                                ' 1535 is entry 255, the last 8 bytes, 2040-2047.
                                                For Count_ProgTx = 0 To 255

                                                    If PGNInfo_inputs(Count_ProgTx + 1280).PGNArray_index = -1 Then
                                                        transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                        transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                    Else
                                                        transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 1280).PGNArray_index) And &HFF
                                                        transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 1280).PGNArray_index) >> 8) And &HFF
                                                    End If

                                                    transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 1280).PGNTick_index) And &HFF
                                                    transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 1280).PGNTick_index) >> 8) And &HFF

                                                    transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 1280).UpdateTick) And &HFF
                                                    transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 1280).UpdateTick) >> 8) And &HFF

                                                    '' length/data length/expect data size
                                                    If PGNInfo_inputs(Count_ProgTx + 1280).Length = -1 Then
                                                        transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                        transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                    Else
                                                        transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 1280).Length) And &HFF
                                                        transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 1280).Length) >> 8) And &HFF
                                                    End If
                                                Next


                                                ' Frame number 5, tried like every other frame: up
                                                ' to four times, then the exit label.
                                                For retry_count = 0 To 3
                                                    If TransmitOneFrame(transmitBuf, 5, Program_Finished) Then
                                                        Exit For
                                                    End If
                                                Next
                                                If retry_count > 3 Then
                                                    MsgBox("Fail to program in the 6th 2048 bytes")
                                                    GoTo ExitAndEnableButton
                                                Else
                                                    If Program_Finished = True Then
                                                        MsgBox("Success!")
                                                    Else
                                                        retry_count = 0

                                                        ' Frame 6 holds input slots 1536-1791. Example: slot
                                                        ' 1600 is entry 64, bytes 512-519.
                                                        For Count_ProgTx = 0 To 255

                                                            If PGNInfo_inputs(Count_ProgTx + 1536).PGNArray_index = -1 Then
                                                                transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                                transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                            Else
                                                                transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 1536).PGNArray_index) And &HFF
                                                                transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 1536).PGNArray_index) >> 8) And &HFF
                                                            End If

                                                            transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 1536).PGNTick_index) And &HFF
                                                            transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 1536).PGNTick_index) >> 8) And &HFF

                                                            transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 1536).UpdateTick) And &HFF
                                                            transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 1536).UpdateTick) >> 8) And &HFF

                                                            '' length/data length/expect data size
                                                            If PGNInfo_inputs(Count_ProgTx + 1536).Length = -1 Then
                                                                transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                                transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                            Else
                                                                transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 1536).Length) And &HFF
                                                                transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 1536).Length) >> 8) And &HFF
                                                            End If
                                                        Next


                                                        ' Frame number 6. The buffer is fully rewritten
                                                        ' before each send, so nothing of frame 5 remains in
                                                        ' bytes 0-2047.
                                                        For retry_count = 0 To 3
                                                            If TransmitOneFrame(transmitBuf, 6, Program_Finished) Then
                                                                Exit For
                                                            End If
                                                        Next
                                                        If retry_count > 3 Then
                                                            MsgBox("Fail to program in the 7th 2048 bytes")
                                                            GoTo ExitAndEnableButton
                                                        Else
                                                            If Program_Finished = True Then
                                                                MsgBox("Success!")
                                                            Else
                                                                retry_count = 0

                                                                ' Frame 7 holds input slots 1792-2047. After it, all
                                                                ' 2048 input slots have gone out in order: slot s in
                                                                ' frame s \ 256 at byte (s Mod 256) × 8. Example:
                                                                ' slot 2047 is frame 7, bytes 2040-2047.
                                                                For Count_ProgTx = 0 To 255

                                                                    If PGNInfo_inputs(Count_ProgTx + 1792).PGNArray_index = -1 Then
                                                                        transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                                        transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                                    Else
                                                                        transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_inputs(Count_ProgTx + 1792).PGNArray_index) And &HFF
                                                                        transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_inputs(Count_ProgTx + 1792).PGNArray_index) >> 8) And &HFF
                                                                    End If

                                                                    transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_inputs(Count_ProgTx + 1792).PGNTick_index) And &HFF
                                                                    transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_inputs(Count_ProgTx + 1792).PGNTick_index) >> 8) And &HFF

                                                                    transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_inputs(Count_ProgTx + 1792).UpdateTick) And &HFF
                                                                    transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_inputs(Count_ProgTx + 1792).UpdateTick) >> 8) And &HFF

                                                                    '' length/data length/expect data size
                                                                    If PGNInfo_inputs(Count_ProgTx + 1792).Length = -1 Then
                                                                        transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                                        transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                                    Else
                                                                        transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_inputs(Count_ProgTx + 1792).Length) And &HFF
                                                                        transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_inputs(Count_ProgTx + 1792).Length) >> 8) And &HFF
                                                                    End If
                                                                Next


                                                                ' Frame number 7 closes the received-message table.
                                                                For retry_count = 0 To 3
                                                                    If TransmitOneFrame(transmitBuf, 7, Program_Finished) Then
                                                                        Exit For
                                                                    End If
                                                                Next
                                                                If retry_count > 3 Then
                                                                    MsgBox("Fail to program in the 8th 2048 bytes")
                                                                    GoTo ExitAndEnableButton
                                                                Else

                                                                    ' Success after frame 7 leaves the transmit tables
                                                                    ' unsent.
                                                                    If Program_Finished = True Then
                                                                        MsgBox("Success!")
                                                                    Else
                                                                        retry_count = 0

                                                                        ' Frame 8 holds output message slots 0-255 in the
                                                                        ' same 8-byte layout. For J1939, Length bytes 6-7
                                                                        ' also carry the priority in bits 12-14. Example:
                                                                        ' Length &H6008 goes out as 08 60.
                                                                        For Count_ProgTx = 0 To 255

                                                                            If PGNInfo_outputs(Count_ProgTx + 0).PGNArray_index = -1 Then
                                                                                transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                                                transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                                            Else
                                                                                transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_outputs(Count_ProgTx + 0).PGNArray_index) And &HFF
                                                                                transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_outputs(Count_ProgTx + 0).PGNArray_index) >> 8) And &HFF
                                                                            End If

                                                                            transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_outputs(Count_ProgTx + 0).PGNTick_index) And &HFF
                                                                            transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_outputs(Count_ProgTx + 0).PGNTick_index) >> 8) And &HFF

                                                                            transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_outputs(Count_ProgTx + 0).UpdateTick) And &HFF
                                                                            transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_outputs(Count_ProgTx + 0).UpdateTick) >> 8) And &HFF

                                                                            '' length/data length/expect data size
                                                                            If PGNInfo_outputs(Count_ProgTx + 0).Length = -1 Then
                                                                                transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                                                transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                                            Else
                                                                                ' An output Length is sent with its priority bits,
                                                                                ' while the offset pass advanced the transmit
                                                                                ' counter by the low 12 bits only.
                                                                                transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_outputs(Count_ProgTx + 0).Length) And &HFF
                                                                                transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_outputs(Count_ProgTx + 0).Length) >> 8) And &HFF
                                                                            End If
                                                                        Next


                                                                        ' Frame number 8 opens the transmit tables; the
                                                                        ' receive tables went out as frames 0-7.
                                                                        For retry_count = 0 To 3
                                                                            If TransmitOneFrame(transmitBuf, 8, Program_Finished) Then
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        If retry_count > 3 Then
                                                                            MsgBox("Fail to program in the 9th 2048 bytes")
                                                                            GoTo ExitAndEnableButton
                                                                        Else

                                                                            If Program_Finished = True Then
                                                                                MsgBox("Success!")
                                                                            Else
                                                                                retry_count = 0

                                                                                ' Frame 9 holds output slots 256-511. Example: slot
                                                                                ' 260 is entry 4, bytes 32-39.
                                                                                For Count_ProgTx = 0 To 255

                                                                                    If PGNInfo_outputs(Count_ProgTx + 256).PGNArray_index = -1 Then
                                                                                        transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                                                        transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                                                    Else
                                                                                        transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_outputs(Count_ProgTx + 256).PGNArray_index) And &HFF
                                                                                        transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_outputs(Count_ProgTx + 256).PGNArray_index) >> 8) And &HFF
                                                                                    End If

                                                                                    transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_outputs(Count_ProgTx + 256).PGNTick_index) And &HFF
                                                                                    transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_outputs(Count_ProgTx + 256).PGNTick_index) >> 8) And &HFF

                                                                                    transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_outputs(Count_ProgTx + 256).UpdateTick) And &HFF
                                                                                    transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_outputs(Count_ProgTx + 256).UpdateTick) >> 8) And &HFF

                                                                                    '' length/data length/expect data size
                                                                                    If PGNInfo_outputs(Count_ProgTx + 256).Length = -1 Then
                                                                                        transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                                                        transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                                                    Else
                                                                                        transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_outputs(Count_ProgTx + 256).Length) And &HFF
                                                                                        transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_outputs(Count_ProgTx + 256).Length) >> 8) And &HFF
                                                                                    End If
                                                                                Next


                                                                                ' Frame number 9. The output tables take four
                                                                                ' frames, since PGNInfo_outputs has 1024 slots.
                                                                                For retry_count = 0 To 3
                                                                                    If TransmitOneFrame(transmitBuf, 9, Program_Finished) Then
                                                                                        Exit For
                                                                                    End If
                                                                                Next
                                                                                If retry_count > 3 Then
                                                                                    MsgBox("Fail to program in the 10th 2048 bytes")
                                                                                    GoTo ExitAndEnableButton
                                                                                Else
                                                                                    If Program_Finished = True Then
                                                                                        MsgBox("Success!")
                                                                                    Else
                                                                                        retry_count = 0

                                                                                        ' Frame 10 holds output slots 512-767. Example: slot
                                                                                        ' 700 is entry 188, bytes 1504-1511.
                                                                                        For Count_ProgTx = 0 To 255

                                                                                            If PGNInfo_outputs(Count_ProgTx + 512).PGNArray_index = -1 Then
                                                                                                transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                                                                transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                                                            Else
                                                                                                transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_outputs(Count_ProgTx + 512).PGNArray_index) And &HFF
                                                                                                transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_outputs(Count_ProgTx + 512).PGNArray_index) >> 8) And &HFF
                                                                                            End If

                                                                                            transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_outputs(Count_ProgTx + 512).PGNTick_index) And &HFF
                                                                                            transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_outputs(Count_ProgTx + 512).PGNTick_index) >> 8) And &HFF

                                                                                            transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_outputs(Count_ProgTx + 512).UpdateTick) And &HFF
                                                                                            transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_outputs(Count_ProgTx + 512).UpdateTick) >> 8) And &HFF

                                                                                            '' length/data length/expect data size
                                                                                            If PGNInfo_outputs(Count_ProgTx + 512).Length = -1 Then
                                                                                                transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                                                                transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                                                            Else
                                                                                                transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_outputs(Count_ProgTx + 512).Length) And &HFF
                                                                                                transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_outputs(Count_ProgTx + 512).Length) >> 8) And &HFF
                                                                                            End If
                                                                                        Next


                                                                                        ' Frame number 10, with the usual four tries.
                                                                                        For retry_count = 0 To 3
                                                                                            If TransmitOneFrame(transmitBuf, 10, Program_Finished) Then
                                                                                                Exit For
                                                                                            End If
                                                                                        Next
                                                                                        If retry_count > 3 Then
                                                                                            MsgBox("Fail to program in the 11th 2048 bytes")
                                                                                            GoTo ExitAndEnableButton
                                                                                        Else
                                                                                            If Program_Finished = True Then
                                                                                                MsgBox("Success!")
                                                                                            Else
                                                                                                retry_count = 0

                                                                                                ' Frame 11 holds output slots 768-1023, the last
                                                                                                ' quarter. After it, all 1024 output slots have gone
                                                                                                ' out, slot s in frame 8 + s \ 256.
                                                                                                For Count_ProgTx = 0 To 255

                                                                                                    If PGNInfo_outputs(Count_ProgTx + 768).PGNArray_index = -1 Then
                                                                                                        transmitBuf((Count_ProgTx * 8) + 0) = &HFF
                                                                                                        transmitBuf((Count_ProgTx * 8) + 1) = &HFF
                                                                                                    Else
                                                                                                        transmitBuf((Count_ProgTx * 8) + 0) = (PGNInfo_outputs(Count_ProgTx + 768).PGNArray_index) And &HFF
                                                                                                        transmitBuf((Count_ProgTx * 8) + 1) = ((PGNInfo_outputs(Count_ProgTx + 768).PGNArray_index) >> 8) And &HFF
                                                                                                    End If

                                                                                                    transmitBuf((Count_ProgTx * 8) + 2) = (PGNInfo_outputs(Count_ProgTx + 768).PGNTick_index) And &HFF
                                                                                                    transmitBuf((Count_ProgTx * 8) + 3) = ((PGNInfo_outputs(Count_ProgTx + 768).PGNTick_index) >> 8) And &HFF

                                                                                                    transmitBuf((Count_ProgTx * 8) + 4) = (PGNInfo_outputs(Count_ProgTx + 768).UpdateTick) And &HFF
                                                                                                    transmitBuf((Count_ProgTx * 8) + 5) = ((PGNInfo_outputs(Count_ProgTx + 768).UpdateTick) >> 8) And &HFF

                                                                                                    '' length/data length/expect data size
                                                                                                    If PGNInfo_outputs(Count_ProgTx + 768).Length = -1 Then
                                                                                                        transmitBuf((Count_ProgTx * 8) + 6) = &HFF
                                                                                                        transmitBuf((Count_ProgTx * 8) + 7) = &HFF
                                                                                                    Else
                                                                                                        transmitBuf((Count_ProgTx * 8) + 6) = (PGNInfo_outputs(Count_ProgTx + 768).Length) And &HFF
                                                                                                        transmitBuf((Count_ProgTx * 8) + 7) = ((PGNInfo_outputs(Count_ProgTx + 768).Length) >> 8) And &HFF
                                                                                                    End If
                                                                                                Next


                                                                                                ' Frame number 11 closes the transmitted-message
                                                                                                ' table.
                                                                                                For retry_count = 0 To 3
                                                                                                    If TransmitOneFrame(transmitBuf, 11, Program_Finished) Then
                                                                                                        Exit For
                                                                                                    End If
                                                                                                Next
                                                                                                If retry_count > 3 Then
                                                                                                    MsgBox("Fail to program in the 12th 2048 bytes")
                                                                                                    GoTo ExitAndEnableButton
                                                                                                Else
                                                                                                    ' Success after frame 11 leaves the register tables
                                                                                                    ' unsent.
                                                                                                    If Program_Finished = True Then
                                                                                                        MsgBox("Success!")
                                                                                                    Else
                                                                                                        retry_count = 0

                                                                                                        ' Frame 12 holds input registers 0-511, 4 bytes
                                                                                                        ' each, little-endian: bytes 0-1 the data offset
                                                                                                        ' with bit 14, and bytes 2-3 the message slot.
                                                                                                        ' Register k stands for address
                                                                                                        ' First_Modbus_InputRegisterAddr + k. Example:
                                                                                                        ' offset &H4012 in message slot 23 goes out as 12 40
                                                                                                        ' 17 00.
                                                                                                        For Count_ProgTx = 0 To 511

                                                                                                            ' Padded and unused registers carry -1 and go out as
                                                                                                            ' FF FF in their offset bytes.
                                                                                                            If InputRegister(Count_ProgTx + 0).PGNArray_index = -1 Then
                                                                                                                transmitBuf((Count_ProgTx * 4) + 0) = &HFF
                                                                                                                transmitBuf((Count_ProgTx * 4) + 1) = &HFF
                                                                                                            Else
                                                                                                                transmitBuf((Count_ProgTx * 4) + 0) = (InputRegister(Count_ProgTx + 0).PGNArray_index) And &HFF
                                                                                                                transmitBuf((Count_ProgTx * 4) + 1) = ((InputRegister(Count_ProgTx + 0).PGNArray_index) >> 8) And &HFF
                                                                                                            End If


                                                                                                            ' The message slot lets the register be tied to its
                                                                                                            ' message's Length, period and number from frames
                                                                                                            ' 0-7.
                                                                                                            transmitBuf((Count_ProgTx * 4) + 2) = (InputRegister(Count_ProgTx + 0).PGNInfo_inputs_index) And &HFF
                                                                                                            transmitBuf((Count_ProgTx * 4) + 3) = ((InputRegister(Count_ProgTx + 0).PGNInfo_inputs_index) >> 8) And &HFF

                                                                                                        Next
                                                                                                        ' Frame number 12. Each register frame packs 512
                                                                                                        ' entries of 4 bytes.
                                                                                                        For retry_count = 0 To 3
                                                                                                            If TransmitOneFrame(transmitBuf, 12, Program_Finished) Then
                                                                                                                Exit For
                                                                                                            End If
                                                                                                        Next
                                                                                                        If retry_count > 3 Then
                                                                                                            MsgBox("Fail to program in the 13th 2048 bytes")
                                                                                                            GoTo ExitAndEnableButton
                                                                                                        Else
                                                                                                            If Program_Finished = True Then
                                                                                                                MsgBox("Success!")
                                                                                                            Else
                                                                                                                retry_count = 0

                                                                                                                ' Frame 13 holds input registers 512-1023. Example:
                                                                                                                ' register 700 is entry 188, bytes 752-755.
                                                                                                                For Count_ProgTx = 0 To 511

                                                                                                                    If InputRegister(Count_ProgTx + 512).PGNArray_index = -1 Then
                                                                                                                        transmitBuf((Count_ProgTx * 4) + 0) = &HFF
                                                                                                                        transmitBuf((Count_ProgTx * 4) + 1) = &HFF
                                                                                                                    Else
                                                                                                                        transmitBuf((Count_ProgTx * 4) + 0) = (InputRegister(Count_ProgTx + 512).PGNArray_index) And &HFF
                                                                                                                        transmitBuf((Count_ProgTx * 4) + 1) = ((InputRegister(Count_ProgTx + 512).PGNArray_index) >> 8) And &HFF
                                                                                                                    End If


                                                                                                                    transmitBuf((Count_ProgTx * 4) + 2) = (InputRegister(Count_ProgTx + 512).PGNInfo_inputs_index) And &HFF
                                                                                                                    transmitBuf((Count_ProgTx * 4) + 3) = ((InputRegister(Count_ProgTx + 512).PGNInfo_inputs_index) >> 8) And &HFF

                                                                                                                Next
                                                                                                                ' Frame number 13, the second of four input-register
                                                                                                                ' frames.
                                                                                                                For retry_count = 0 To 3
                                                                                                                    If TransmitOneFrame(transmitBuf, 13, Program_Finished) Then
                                                                                                                        Exit For
                                                                                                                    End If
                                                                                                                Next
                                                                                                                If retry_count > 3 Then
                                                                                                                    MsgBox("Fail to program in the 14th 2048 bytes")
                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                Else
                                                                                                                    If Program_Finished = True Then
                                                                                                                        MsgBox("Success!")
                                                                                                                    Else
                                                                                                                        retry_count = 0

                                                                                                                        ' Frame 14 holds input registers 1024-1535. Example:
                                                                                                                        ' register 1100 is entry 76, bytes 304-307.
                                                                                                                        For Count_ProgTx = 0 To 511

                                                                                                                            If InputRegister(Count_ProgTx + 1024).PGNArray_index = -1 Then
                                                                                                                                transmitBuf((Count_ProgTx * 4) + 0) = &HFF
                                                                                                                                transmitBuf((Count_ProgTx * 4) + 1) = &HFF
                                                                                                                            Else
                                                                                                                                transmitBuf((Count_ProgTx * 4) + 0) = (InputRegister(Count_ProgTx + 1024).PGNArray_index) And &HFF
                                                                                                                                transmitBuf((Count_ProgTx * 4) + 1) = ((InputRegister(Count_ProgTx + 1024).PGNArray_index) >> 8) And &HFF
                                                                                                                            End If


                                                                                                                            transmitBuf((Count_ProgTx * 4) + 2) = (InputRegister(Count_ProgTx + 1024).PGNInfo_inputs_index) And &HFF
                                                                                                                            transmitBuf((Count_ProgTx * 4) + 3) = ((InputRegister(Count_ProgTx + 1024).PGNInfo_inputs_index) >> 8) And &HFF

                                                                                                                        Next
                                                                                                                        ' Frame number 14. Registers past
                                                                                                                        ' Count_InputRegister still go out, with the -1
                                                                                                                        ' offset from the reset.
                                                                                                                        For retry_count = 0 To 3
                                                                                                                            If TransmitOneFrame(transmitBuf, 14, Program_Finished) Then
                                                                                                                                Exit For
                                                                                                                            End If
                                                                                                                        Next
                                                                                                                        If retry_count > 3 Then
                                                                                                                            MsgBox("Fail to program in the 15th 2048 bytes")
                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                        Else
                                                                                                                            If Program_Finished = True Then
                                                                                                                                MsgBox("Success!")
                                                                                                                            Else
                                                                                                                                retry_count = 0

                                                                                                                                ' Frame 15 holds input registers 1536-2047, which
                                                                                                                                ' completes the 2048 input register slots.
                                                                                                                                For Count_ProgTx = 0 To 511

                                                                                                                                    If InputRegister(Count_ProgTx + 1536).PGNArray_index = -1 Then
                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 0) = &HFF
                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 1) = &HFF
                                                                                                                                    Else
                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 0) = (InputRegister(Count_ProgTx + 1536).PGNArray_index) And &HFF
                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 1) = ((InputRegister(Count_ProgTx + 1536).PGNArray_index) >> 8) And &HFF
                                                                                                                                    End If


                                                                                                                                    transmitBuf((Count_ProgTx * 4) + 2) = (InputRegister(Count_ProgTx + 1536).PGNInfo_inputs_index) And &HFF
                                                                                                                                    transmitBuf((Count_ProgTx * 4) + 3) = ((InputRegister(Count_ProgTx + 1536).PGNInfo_inputs_index) >> 8) And &HFF

                                                                                                                                Next
                                                                                                                                ' Frame number 15 closes the input-register table.
                                                                                                                                For retry_count = 0 To 3
                                                                                                                                    If TransmitOneFrame(transmitBuf, 15, Program_Finished) Then
                                                                                                                                        Exit For
                                                                                                                                    End If
                                                                                                                                Next
                                                                                                                                If retry_count > 3 Then
                                                                                                                                    MsgBox("Fail to program in the 16th 2048 bytes")
                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                Else
                                                                                                                                    If Program_Finished = True Then
                                                                                                                                        MsgBox("Success!")
                                                                                                                                    Else
                                                                                                                                        retry_count = 0

                                                                                                                                        ' Frame 16 holds holding registers 0-511 in the same
                                                                                                                                        ' 4-byte layout: offset with bit 14, then message
                                                                                                                                        ' slot in PGNInfo_outputs. Register k stands for
                                                                                                                                        ' First_Modbus_HoldingRegisterAddr + k.
                                                                                                                                        For Count_ProgTx = 0 To 511

                                                                                                                                            If OutputRegister(Count_ProgTx + 0).PGNArray_index = -1 Then
                                                                                                                                                transmitBuf((Count_ProgTx * 4) + 0) = &HFF
                                                                                                                                                transmitBuf((Count_ProgTx * 4) + 1) = &HFF
                                                                                                                                            Else
                                                                                                                                                transmitBuf((Count_ProgTx * 4) + 0) = (OutputRegister(Count_ProgTx + 0).PGNArray_index) And &HFF
                                                                                                                                                transmitBuf((Count_ProgTx * 4) + 1) = ((OutputRegister(Count_ProgTx + 0).PGNArray_index) >> 8) And &HFF
                                                                                                                                            End If

                                                                                                                                            ' Bytes 2-3 point into the output slots sent in
                                                                                                                                            ' frames 8-11, not into the input slots.
                                                                                                                                            transmitBuf((Count_ProgTx * 4) + 2) = (OutputRegister(Count_ProgTx + 0).PGNInfo_outputs_index) And &HFF
                                                                                                                                            transmitBuf((Count_ProgTx * 4) + 3) = ((OutputRegister(Count_ProgTx + 0).PGNInfo_outputs_index) >> 8) And &HFF

                                                                                                                                        Next
                                                                                                                                        ' Frame number 16, the first of two holding-register
                                                                                                                                        ' frames, since there are 1024 holding register
                                                                                                                                        ' slots.
                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                            If TransmitOneFrame(transmitBuf, 16, Program_Finished) Then
                                                                                                                                                Exit For
                                                                                                                                            End If
                                                                                                                                        Next
                                                                                                                                        If retry_count > 3 Then
                                                                                                                                            MsgBox("Fail to program in the 17th 2048 bytes")
                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                        Else
                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                MsgBox("Success!")
                                                                                                                                            Else
                                                                                                                                                retry_count = 0

                                                                                                                                                ' Frame 17 holds holding registers 512-1023.
                                                                                                                                                ' Example: register 1023 is entry 511, bytes
                                                                                                                                                ' 2044-2047.
                                                                                                                                                For Count_ProgTx = 0 To 511

                                                                                                                                                    If OutputRegister(Count_ProgTx + 512).PGNArray_index = -1 Then
                                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 0) = &HFF
                                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 1) = &HFF
                                                                                                                                                    Else
                                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 0) = (OutputRegister(Count_ProgTx + 512).PGNArray_index) And &HFF
                                                                                                                                                        transmitBuf((Count_ProgTx * 4) + 1) = ((OutputRegister(Count_ProgTx + 512).PGNArray_index) >> 8) And &HFF
                                                                                                                                                    End If

                                                                                                                                                    transmitBuf((Count_ProgTx * 4) + 2) = (OutputRegister(Count_ProgTx + 512).PGNInfo_outputs_index) And &HFF
                                                                                                                                                    transmitBuf((Count_ProgTx * 4) + 3) = ((OutputRegister(Count_ProgTx + 512).PGNInfo_outputs_index) >> 8) And &HFF

                                                                                                                                                Next
                                                                                                                                                ' Frame number 17 closes the holding-register table.
                                                                                                                                                For retry_count = 0 To 3
                                                                                                                                                    If TransmitOneFrame(transmitBuf, 17, Program_Finished) Then
                                                                                                                                                        Exit For
                                                                                                                                                    End If
                                                                                                                                                Next
                                                                                                                                                If retry_count > 3 Then
                                                                                                                                                    MsgBox("Fail to program in the 18th 2048 bytes")
                                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                                Else
                                                                                                                                                    If Program_Finished = True Then
                                                                                                                                                        MsgBox("Success!")
                                                                                                                                                    Else
                                                                                                                                                        retry_count = 0

                                                                                                                                                        ' Frame 18 holds Invert_CANIDH13_inputs entries
                                                                                                                                                        ' 0-1023, 2 bytes each, little-endian. Entry i
                                                                                                                                                        ' answers for the value CANIDH13_inputs(0) + i.
                                                                                                                                                        ' Example: a list of &H120 then &H125 makes entry 0
                                                                                                                                                        ' hold 0 and entry 5 hold 1, so bytes 10-11 are 01
                                                                                                                                                        ' 00. In 11-bit mode the list is just 0, so entry 0
                                                                                                                                                        ' holds 0.
                                                                                                                                                        For Count_ProgTx = 0 To 1023
                                                                                                                                                            transmitBuf((Count_ProgTx * 2) + 0) = ((Invert_CANIDH13_inputs(Count_ProgTx + 0)) And &HFF)
                                                                                                                                                            transmitBuf((Count_ProgTx * 2) + 1) = (((Invert_CANIDH13_inputs(Count_ProgTx + 0)) >> 8) And &HFF)

                                                                                                                                                        Next
                                                                                                                                                        ' Frame number 18. The upper-ID inverse table is
                                                                                                                                                        ' 2048 entries of 2 bytes, so it takes two frames.
                                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                                            If TransmitOneFrame(transmitBuf, 18, Program_Finished) Then
                                                                                                                                                                Exit For
                                                                                                                                                            End If
                                                                                                                                                        Next
                                                                                                                                                        If retry_count > 3 Then
                                                                                                                                                            MsgBox("Fail to program in the 19th 2048 bytes")
                                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                                        Else
                                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                                MsgBox("Success!")
                                                                                                                                                            Else
                                                                                                                                                                retry_count = 0

                                                                                                                                                                ' Frame 19 holds Invert_CANIDH13_inputs entries
                                                                                                                                                                ' 1024-2047, that is, values CANIDH13_inputs(0) +
                                                                                                                                                                ' 1024 up to + 2047.
                                                                                                                                                                For Count_ProgTx = 0 To 1023
                                                                                                                                                                    transmitBuf((Count_ProgTx * 2) + 0) = ((Invert_CANIDH13_inputs(Count_ProgTx + 1024)) And &HFF)
                                                                                                                                                                    transmitBuf((Count_ProgTx * 2) + 1) = (((Invert_CANIDH13_inputs(Count_ProgTx + 1024)) >> 8) And &HFF)

                                                                                                                                                                Next
                                                                                                                                                                ' Frame number 19 closes the upper-ID inverse table.
                                                                                                                                                                ' No such table is sent for the output side.
                                                                                                                                                                For retry_count = 0 To 3
                                                                                                                                                                    If TransmitOneFrame(transmitBuf, 19, Program_Finished) Then
                                                                                                                                                                        Exit For
                                                                                                                                                                    End If
                                                                                                                                                                Next
                                                                                                                                                                If retry_count > 3 Then
                                                                                                                                                                    MsgBox("Fail to program in the 20th 2048 bytes")
                                                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                                                Else
                                                                                                                                                                    If Program_Finished = True Then
                                                                                                                                                                        MsgBox("Success!")
                                                                                                                                                                    Else
                                                                                                                                                                        retry_count = 0

                                                                                                                                                                        ' Frame 20 holds PGNInfo_input_index_fromTick
                                                                                                                                                                        ' 0-1023, 2 bytes each: for message number n, the
                                                                                                                                                                        ' slot it occupies. Example: message 2 in slot 23
                                                                                                                                                                        ' gives bytes 4-5 = 17 00.
                                                                                                                                                                        For Count_ProgTx = 0 To 1023
                                                                                                                                                                            transmitBuf((Count_ProgTx * 2) + 0) = (PGNInfo_input_index_fromTick(Count_ProgTx + 0)) And &HFF
                                                                                                                                                                            transmitBuf((Count_ProgTx * 2) + 1) = ((PGNInfo_input_index_fromTick(Count_ProgTx + 0)) >> 8) And &HFF

                                                                                                                                                                        Next
                                                                                                                                                                        ' Frame number 20, tried like the others.
                                                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                                                            If TransmitOneFrame(transmitBuf, 20, Program_Finished) Then
                                                                                                                                                                                Exit For
                                                                                                                                                                            End If
                                                                                                                                                                        Next
                                                                                                                                                                        If retry_count > 3 Then
                                                                                                                                                                            MsgBox("Fail to program in the 21th 2048 bytes")
                                                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                                                        Else
                                                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                                                MsgBox("Success!")
                                                                                                                                                                            Else
                                                                                                                                                                                retry_count = 0

                                                                                                                                                                                ' Frame 21 holds message numbers 1024-2047 of the
                                                                                                                                                                                ' same reverse table. Entries past
                                                                                                                                                                                ' Count_PGNInfo_inputs are not written by the merge
                                                                                                                                                                                ' pass.
                                                                                                                                                                                For Count_ProgTx = 0 To 1023
                                                                                                                                                                                    transmitBuf((Count_ProgTx * 2) + 0) = (PGNInfo_input_index_fromTick(Count_ProgTx + 1024)) And &HFF
                                                                                                                                                                                    transmitBuf((Count_ProgTx * 2) + 1) = ((PGNInfo_input_index_fromTick(Count_ProgTx + 1024)) >> 8) And &HFF

                                                                                                                                                                                Next
                                                                                                                                                                                ' Frame number 21 closes the received reverse table.
                                                                                                                                                                                For retry_count = 0 To 3
                                                                                                                                                                                    If TransmitOneFrame(transmitBuf, 21, Program_Finished) Then
                                                                                                                                                                                        Exit For
                                                                                                                                                                                    End If
                                                                                                                                                                                Next
                                                                                                                                                                                If retry_count > 3 Then
                                                                                                                                                                                    MsgBox("Fail to program in the 22th 2048 bytes")
                                                                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                                                                Else
                                                                                                                                                                                    If Program_Finished = True Then
                                                                                                                                                                                        MsgBox("Success!")
                                                                                                                                                                                    Else
                                                                                                                                                                                        retry_count = 0

                                                                                                                                                                                        ' Frame 22 holds PGNInfo_output_index_fromTick
                                                                                                                                                                                        ' 0-1023, 2 bytes each, one frame for the 1024
                                                                                                                                                                                        ' possible output messages.
                                                                                                                                                                                        For Count_ProgTx = 0 To 1023
                                                                                                                                                                                            transmitBuf((Count_ProgTx * 2) + 0) = (PGNInfo_output_index_fromTick(Count_ProgTx + 0)) And &HFF
                                                                                                                                                                                            transmitBuf((Count_ProgTx * 2) + 1) = ((PGNInfo_output_index_fromTick(Count_ProgTx + 0)) >> 8) And &HFF

                                                                                                                                                                                        Next
                                                                                                                                                                                        ' Frame number 22.
                                                                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                                                                            If TransmitOneFrame(transmitBuf, 22, Program_Finished) Then
                                                                                                                                                                                                Exit For
                                                                                                                                                                                            End If
                                                                                                                                                                                        Next
                                                                                                                                                                                        If retry_count > 3 Then
                                                                                                                                                                                            MsgBox("Fail to program in the 23th 2048 bytes")
                                                                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                                                                        Else
                                                                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                                                                MsgBox("Success!")
                                                                                                                                                                                            Else
                                                                                                                                                                                                retry_count = 0

                                                                                                                                                                                                ' Frame 23 holds SourceAddr_inputs 0-2047, one byte
                                                                                                                                                                                                ' per received message number. Only the J1939 merge
                                                                                                                                                                                                ' pass writes this array.
                                                                                                                                                                                                For Count_ProgTx = 0 To 2047

                                                                                                                                                                                                    transmitBuf(Count_ProgTx) = SourceAddr_inputs(Count_ProgTx)

                                                                                                                                                                                                Next
                                                                                                                                                                                                ' Frame number 23.
                                                                                                                                                                                                For retry_count = 0 To 3
                                                                                                                                                                                                    If TransmitOneFrame(transmitBuf, 23, Program_Finished) Then
                                                                                                                                                                                                        Exit For
                                                                                                                                                                                                    End If
                                                                                                                                                                                                Next
                                                                                                                                                                                                If retry_count > 3 Then
                                                                                                                                                                                                    MsgBox("Fail to program in the 24th 2048 bytes")
                                                                                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                                                                                Else
                                                                                                                                                                                                    If Program_Finished = True Then
                                                                                                                                                                                                        MsgBox("Success!")
                                                                                                                                                                                                    Else
                                                                                                                                                                                                        retry_count = 0

                                                                                                                                                                                                        ' Frame 24 starts with the header: byte 0 is the
                                                                                                                                                                                                        ' packed baud/parity byte and byte 1 the packed mode
                                                                                                                                                                                                        ' byte built above.
                                                                                                                                                                                                        transmitBuf(0) = Config_BaudRate_Parity
                                                                                                                                                                                                        transmitBuf(1) = Config_Mode
                                                                                                                                                                                                        ' Bytes 2-11: the new Modbus address, the J1939
                                                                                                                                                                                                        ' address, then the eight name bytes in order from
                                                                                                                                                                                                        ' J1939Name8 down to J1939Name1.
                                                                                                                                                                                                        transmitBuf(2) = CommuParam.NewAddr
                                                                                                                                                                                                        transmitBuf(3) = CommuParam.J1939Addr
                                                                                                                                                                                                        transmitBuf(4) = CommuParam.J1939Name8
                                                                                                                                                                                                        transmitBuf(5) = CommuParam.J1939Name7
                                                                                                                                                                                                        transmitBuf(6) = CommuParam.J1939Name6
                                                                                                                                                                                                        transmitBuf(7) = CommuParam.J1939Name5
                                                                                                                                                                                                        transmitBuf(8) = CommuParam.J1939Name4
                                                                                                                                                                                                        transmitBuf(9) = CommuParam.J1939Name3
                                                                                                                                                                                                        transmitBuf(10) = CommuParam.J1939Name2
                                                                                                                                                                                                        transmitBuf(11) = CommuParam.J1939Name1


                                                                                                                                                                                                        ' Bytes 12-21 describe the receive side: PF count
                                                                                                                                                                                                        ' and PS count (one byte each), then CANIDH13 count,
                                                                                                                                                                                                        ' message count, register count and first register
                                                                                                                                                                                                        ' address (two bytes each, little-endian).
                                                                                                                                                                                                        transmitBuf(12) = Count_PF_inputs
                                                                                                                                                                                                        transmitBuf(13) = Count_PS_inputs
                                                                                                                                                                                                        transmitBuf(14) = (Count_CANIDH13_inputs And &HFF)
                                                                                                                                                                                                        transmitBuf(15) = (Count_CANIDH13_inputs >> 8) And &HFF
                                                                                                                                                                                                        transmitBuf(16) = (Count_PGNInfo_inputs And &HFF)
                                                                                                                                                                                                        transmitBuf(17) = ((Count_PGNInfo_inputs >> 8) And &HFF)
                                                                                                                                                                                                        ' Count_InputRegister includes padding slots.
                                                                                                                                                                                                        ' Example: one-register rows at 100 and 103 give 4.
                                                                                                                                                                                                        transmitBuf(18) = (Count_InputRegister And &HFF)
                                                                                                                                                                                                        transmitBuf(19) = ((Count_InputRegister >> 8) And &HFF)

                                                                                                                                                                                                        transmitBuf(20) = (First_Modbus_InputRegisterAddr And &HFF)
                                                                                                                                                                                                        transmitBuf(21) = ((First_Modbus_InputRegisterAddr >> 8) And &HFF)

                                                                                                                                                                                                        ' Bytes 22-31 describe the transmit side in the same
                                                                                                                                                                                                        ' order and widths as bytes 12-21.
                                                                                                                                                                                                        transmitBuf(22) = Count_PF_outputs
                                                                                                                                                                                                        transmitBuf(23) = Count_PS_outputs
                                                                                                                                                                                                        transmitBuf(24) = (Count_CANIDH13_outputs And &HFF)
                                                                                                                                                                                                        transmitBuf(25) = ((Count_CANIDH13_outputs >> 8) And &HFF)
                                                                                                                                                                                                        transmitBuf(26) = (Count_PGNInfo_outputs And &HFF)
                                                                                                                                                                                                        transmitBuf(27) = ((Count_PGNInfo_outputs >> 8) And &HFF)
                                                                                                                                                                                                        transmitBuf(28) = (Count_OutputRegister And &HFF)
                                                                                                                                                                                                        transmitBuf(29) = ((Count_OutputRegister >> 8) And &HFF)

                                                                                                                                                                                                        transmitBuf(30) = (First_Modbus_HoldingRegisterAddr And &HFF)
                                                                                                                                                                                                        transmitBuf(31) = ((First_Modbus_HoldingRegisterAddr >> 8) And &HFF)


                                                                                                                                                                                                        ' Bytes 32-543: Invert_PF_inputs, two bytes per byte
                                                                                                                                                                                                        ' value v at 32 + 2v, with -1 sent as FF FF.
                                                                                                                                                                                                        ' Example: v = &HF0 goes to bytes 512-513.
                                                                                                                                                                                                        For Count_ProgTx = 0 To 255

                                                                                                                                                                                                            If Invert_PF_inputs(Count_ProgTx) = -1 Then
                                                                                                                                                                                                                transmitBuf(32 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                                transmitBuf(33 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                            Else
                                                                                                                                                                                                                transmitBuf(32 + Count_ProgTx * 2) = (Invert_PF_inputs(Count_ProgTx) And &HFF)
                                                                                                                                                                                                                transmitBuf(33 + Count_ProgTx * 2) = (Invert_PF_inputs(Count_ProgTx) >> 8) And &HFF
                                                                                                                                                                                                            End If

                                                                                                                                                                                                        Next


                                                                                                                                                                                                        ' Bytes 544-1055: Invert_PS_inputs at 544 + 2v.
                                                                                                                                                                                                        ' Example: v = &H20 goes to bytes 608-609.
                                                                                                                                                                                                        For Count_ProgTx = 0 To 255

                                                                                                                                                                                                            If Invert_PS_inputs(Count_ProgTx) = -1 Then
                                                                                                                                                                                                                transmitBuf(544 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                                transmitBuf(545 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                            Else
                                                                                                                                                                                                                transmitBuf(544 + Count_ProgTx * 2) = (Invert_PS_inputs(Count_ProgTx) And &HFF)
                                                                                                                                                                                                                transmitBuf(545 + Count_ProgTx * 2) = ((Invert_PS_inputs(Count_ProgTx) >> 8) And &HFF)
                                                                                                                                                                                                            End If
                                                                                                                                                                                                        Next


                                                                                                                                                                                                        ' Bytes 1056-1567: Invert_PF_outputs at 1056 + 2v.
                                                                                                                                                                                                        ' Example: v = 255 goes to bytes 1566-1567.
                                                                                                                                                                                                        For Count_ProgTx = 0 To 255

                                                                                                                                                                                                            If Invert_PF_outputs(Count_ProgTx) = -1 Then
                                                                                                                                                                                                                transmitBuf(1056 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                                transmitBuf(1057 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                            Else
                                                                                                                                                                                                                transmitBuf(1056 + Count_ProgTx * 2) = (Invert_PF_outputs(Count_ProgTx) And &HFF)
                                                                                                                                                                                                                transmitBuf(1057 + Count_ProgTx * 2) = ((Invert_PF_outputs(Count_ProgTx) >> 8) And &HFF)
                                                                                                                                                                                                            End If
                                                                                                                                                                                                        Next


                                                                                                                                                                                                        ' Bytes 1568-2047 hold Invert_PS_outputs for v =
                                                                                                                                                                                                        ' 0-239 only. 240 × 2 = 480 bytes end exactly at
                                                                                                                                                                                                        ' byte 2047, so v = 240-255 are carried to the start
                                                                                                                                                                                                        ' of frame 25.
                                                                                                                                                                                                        For Count_ProgTx = 0 To 239

                                                                                                                                                                                                            If Invert_PS_outputs(Count_ProgTx) = -1 Then
                                                                                                                                                                                                                transmitBuf(1568 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                                transmitBuf(1569 + Count_ProgTx * 2) = &HFF
                                                                                                                                                                                                            Else
                                                                                                                                                                                                                transmitBuf(1568 + Count_ProgTx * 2) = Invert_PS_outputs(Count_ProgTx) And &HFF
                                                                                                                                                                                                                transmitBuf(1569 + Count_ProgTx * 2) = (Invert_PS_outputs(Count_ProgTx) >> 8) And &HFF
                                                                                                                                                                                                            End If
                                                                                                                                                                                                        Next


                                                                                                                                                                                                        ' Frame number 24, the header frame.
                                                                                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                                                                                            If TransmitOneFrame(transmitBuf, 24, Program_Finished) Then
                                                                                                                                                                                                                Exit For
                                                                                                                                                                                                            End If
                                                                                                                                                                                                        Next
                                                                                                                                                                                                        If retry_count > 3 Then
                                                                                                                                                                                                            MsgBox("Fail to program in the 25th 2048 bytes")
                                                                                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                                                                                        Else
                                                                                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                                                                                MsgBox("Success!")
                                                                                                                                                                                                            Else
                                                                                                                                                                                                                retry_count = 0

                                                                                                                                                                                                                ' Frame 25 opens with the 16 left-over
                                                                                                                                                                                                                ' Invert_PS_outputs entries, v = 240-255, in bytes
                                                                                                                                                                                                                ' 0-31. Example: v = 250 goes to bytes 20-21.
                                                                                                                                                                                                                For Count_ProgTx = 240 To 255

                                                                                                                                                                                                                    If Invert_PS_outputs(Count_ProgTx) = -1 Then
                                                                                                                                                                                                                        transmitBuf((Count_ProgTx - 240) * 2) = &HFF
                                                                                                                                                                                                                        transmitBuf(1 + (Count_ProgTx - 240) * 2) = &HFF
                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                        transmitBuf((Count_ProgTx - 240) * 2) = (Invert_PS_outputs(Count_ProgTx) And &HFF)
                                                                                                                                                                                                                        transmitBuf(1 + (Count_ProgTx - 240) * 2) = (Invert_PS_outputs(Count_ProgTx) >> 8) And &HFF
                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                Next
                                                                                                                                                                                                                ' From here, DataLength is the index of the last
                                                                                                                                                                                                                ' byte written, so each block starts at DataLength +
                                                                                                                                                                                                                ' 1. 31 is the last byte of the carry-over.
                                                                                                                                                                                                                DataLength = 31
                                                                                                                                                                                                                ' The four distinct lists follow back to back from
                                                                                                                                                                                                                ' byte 32, one byte per value, in the order PF
                                                                                                                                                                                                                ' inputs, PS inputs, PF outputs, PS outputs. A list
                                                                                                                                                                                                                ' with count 0 takes no bytes and leaves DataLength
                                                                                                                                                                                                                ' as it was. Example: counts 3, 2, 1 and 4 use bytes
                                                                                                                                                                                                                ' 32-34, 35-36, 37 and 38-41, leaving DataLength at
                                                                                                                                                                                                                ' 41.
                                                                                                                                                                                                                If (Count_PF_inputs > 0) Then
                                                                                                                                                                                                                    For Count_ProgTx = 0 To Count_PF_inputs - 1

                                                                                                                                                                                                                        transmitBuf(32 + Count_ProgTx) = PF_inputs(Count_ProgTx)
                                                                                                                                                                                                                    Next
                                                                                                                                                                                                                    DataLength = 32 + Count_PF_inputs - 1
                                                                                                                                                                                                                End If
                                                                                                                                                                                                                ' PS inputs go right after the PF inputs, so the
                                                                                                                                                                                                                ' receiver needs both counts from frame 24 to find
                                                                                                                                                                                                                ' where each list starts.
                                                                                                                                                                                                                If (Count_PS_inputs > 0) Then

                                                                                                                                                                                                                    For Count_ProgTx = 0 To Count_PS_inputs - 1

                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + Count_ProgTx) = PS_inputs(Count_ProgTx)
                                                                                                                                                                                                                    Next
                                                                                                                                                                                                                    DataLength = DataLength + 1 + Count_PS_inputs - 1
                                                                                                                                                                                                                End If
                                                                                                                                                                                                                ' PF outputs follow the input lists.
                                                                                                                                                                                                                If (Count_PF_outputs > 0) Then

                                                                                                                                                                                                                    For Count_ProgTx = 0 To Count_PF_outputs - 1

                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + Count_ProgTx) = PF_outputs(Count_ProgTx)
                                                                                                                                                                                                                    Next
                                                                                                                                                                                                                    DataLength = DataLength + 1 + Count_PF_outputs - 1
                                                                                                                                                                                                                End If
                                                                                                                                                                                                                ' PS outputs close the byte lists. Each list holds
                                                                                                                                                                                                                ' at most 256 distinct bytes, so the four end by
                                                                                                                                                                                                                ' byte 1055.
                                                                                                                                                                                                                If (Count_PS_outputs > 0) Then

                                                                                                                                                                                                                    For Count_ProgTx = 0 To Count_PS_outputs - 1

                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + Count_ProgTx) = PS_outputs(Count_ProgTx)
                                                                                                                                                                                                                    Next
                                                                                                                                                                                                                    DataLength = DataLength + 1 + Count_PS_outputs - 1
                                                                                                                                                                                                                End If

                                                                                                                                                                                                                '' Abort condition:
                                                                                                                                                                                                                '' 1) If I count to the end of 512 bytes, the last index of Count_ProgTx = 255, while is (256*2 - 1)= First 512 byte - 1
                                                                                                                                                                                                                '' 2) If I  I broke out of the looping by entry > 1023 after Countprogtx = 255, while is (1023% 256)= must be 255
                                                                                                                                                                                                                '' 2) If I  I broke out of the looping by entry > 1023 middle of Countprogtx = 0 to 254
                                                                                                                                                                                                                Dim Abort_last_highbyte_index As Integer = -1
                                                                                                                                                                                                                ' For the input list, Last_Loop_time True means the
                                                                                                                                                                                                                ' entry at Abort_last_highbyte_index went out whole,
                                                                                                                                                                                                                ' and False means only its low byte did.
                                                                                                                                                                                                                ' Just_finish_clock_location_1 True means no
                                                                                                                                                                                                                ' CANIDH13_inputs entry is waiting for the next
                                                                                                                                                                                                                ' frame.
                                                                                                                                                                                                                Dim Last_Loop_time As Boolean = True
                                                                                                                                                                                                                Dim Just_finish_clock_location_1 As Boolean = True
                                                                                                                                                                                                                ' The same three kinds of state for
                                                                                                                                                                                                                ' CANIDH13_outputs, set before the inputs loop
                                                                                                                                                                                                                ' because its GoTo passes the outputs block: the
                                                                                                                                                                                                                ' whole list is then pending, from entry 0.
                                                                                                                                                                                                                Dim Abort_last_highbyte_index_output As Integer = -1
                                                                                                                                                                                                                Dim Last_Loop_time_timeout As Boolean = True
                                                                                                                                                                                                                Dim Just_finish_clock_location_timeout As Boolean = False
                                                                                                                                                                                                                ' Entries are 16-bit, so DataLength is made odd and
                                                                                                                                                                                                                ' the first entry starts on an even byte. Example:
                                                                                                                                                                                                                ' 40 becomes 41, and entries start at 42; 41 stays,
                                                                                                                                                                                                                ' and entries start at 42 as well.
                                                                                                                                                                                                                If (DataLength Mod 2 = 0) Then
                                                                                                                                                                                                                    DataLength = DataLength + 1
                                                                                                                                                                                                                End If

                                                                                                                                                                                                                ' Each CANIDH13_inputs entry is written low byte
                                                                                                                                                                                                                ' then high byte, at DataLength + 1 + 2k and
                                                                                                                                                                                                                ' DataLength + 2 + 2k. When either byte lands on
                                                                                                                                                                                                                ' 2047, the frame's last byte, the loop records
                                                                                                                                                                                                                ' where it stopped and jumps to send frame 25,
                                                                                                                                                                                                                ' leaving the rest for frame 26.
                                                                                                                                                                                                                If Count_CANIDH13_inputs > 0 Then

                                                                                                                                                                                                                    For Count_CANIDH13_temp = 0 To Count_CANIDH13_inputs - 1
                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + (Count_CANIDH13_temp * 2)) = (CANIDH13_inputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                        If (DataLength + 1 + (Count_CANIDH13_temp * 2)) = 2047 Then
                                                                                                                                                                                                                            '' In all cases, one time data of 18-bit CAN ID will at lest include one lower byte. However highbyte data  to lower byte data not necessary to appear in the same time.
                                                                                                                                                                                                                            '' but sure at lease one lower data appear.
                                                                                                                                                                                                                            Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                            ' Only the low byte made it into this frame, so the
                                                                                                                                                                                                                            ' entry's high byte is the first thing frame 26
                                                                                                                                                                                                                            ' writes.
                                                                                                                                                                                                                            Last_Loop_time = False
                                                                                                                                                                                                                            Just_finish_clock_location_1 = False
                                                                                                                                                                                                                            GoTo TryTransmitPromgramandDefaultData25frame
                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                        transmitBuf(DataLength + 2 + (Count_CANIDH13_temp * 2)) = ((CANIDH13_inputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                        ' A high byte at 2047 completes the entry. If more
                                                                                                                                                                                                                        ' entries remain, frame 26 continues from the next
                                                                                                                                                                                                                        ' one; if it was the last, the list is done. Either
                                                                                                                                                                                                                        ' way the jump skips the output list, which then
                                                                                                                                                                                                                        ' starts from entry 0 in frame 26. Example: with
                                                                                                                                                                                                                        ' DataLength 41, entry 1002 has its high byte at 41
                                                                                                                                                                                                                        ' + 2 + 2004 = 2047.
                                                                                                                                                                                                                        If (DataLength + 2 + (Count_CANIDH13_temp * 2)) = 2047 Then

                                                                                                                                                                                                                            Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                            Last_Loop_time = True
                                                                                                                                                                                                                            Just_finish_clock_location_1 = False
                                                                                                                                                                                                                            If Abort_last_highbyte_index <> (Count_CANIDH13_inputs - 1) Then
                                                                                                                                                                                                                                GoTo TryTransmitPromgramandDefaultData25frame
                                                                                                                                                                                                                            Else
                                                                                                                                                                                                                                Just_finish_clock_location_1 = True
                                                                                                                                                                                                                                GoTo TryTransmitPromgramandDefaultData25frame
                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                    Next
                                                                                                                                                                                                                    ' The loop finished inside the frame, so DataLength
                                                                                                                                                                                                                    ' moves to the last high byte. Example: DataLength
                                                                                                                                                                                                                    ' 41 and 3 entries use bytes 42-47, and DataLength
                                                                                                                                                                                                                    ' becomes 41 + 2 + 4 = 47.
                                                                                                                                                                                                                    DataLength = DataLength + 2 + (Count_CANIDH13_inputs - 1) * 2

                                                                                                                                                                                                                End If
                                                                                                                                                                                                                ' Reaching the outputs block, the list is laid out
                                                                                                                                                                                                                ' here: nothing of it stays pending unless the loop
                                                                                                                                                                                                                ' below cuts it. This list is the last block of
                                                                                                                                                                                                                ' the frame, so a full frame ends the loop with Exit
                                                                                                                                                                                                                ' For instead of a GoTo.
                                                                                                                                                                                                                Just_finish_clock_location_timeout = True
                                                                                                                                                                                                                ' Output entries follow right after the input
                                                                                                                                                                                                                ' entries in the same two-byte layout, with the same
                                                                                                                                                                                                                ' stop rule at byte 2047. Example: input entries
                                                                                                                                                                                                                ' ending at 47 put output entry 0 at bytes 48-49.
                                                                                                                                                                                                                If Count_CANIDH13_outputs > 0 Then

                                                                                                                                                                                                                    For Count_CANIDH13_temp = 0 To Count_CANIDH13_outputs - 1
                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + (Count_CANIDH13_temp * 2)) = (CANIDH13_outputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                        If (DataLength + 1 + (Count_CANIDH13_temp * 2)) = 2047 Then
                                                                                                                                                                                                                            ' Only the low byte of this output entry fitted, so
                                                                                                                                                                                                                            ' its high byte is pending for the next frame.
                                                                                                                                                                                                                            Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                            Last_Loop_time_timeout = False
                                                                                                                                                                                                                            Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                            Exit For
                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                        transmitBuf(DataLength + 2 + (Count_CANIDH13_temp * 2)) = ((CANIDH13_outputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                        If (DataLength + 2 + (Count_CANIDH13_temp * 2)) = 2047 Then
                                                                                                                                                                                                                            ' The high byte fitted on 2047. The output list
                                                                                                                                                                                                                            ' counts as done only if this was its last entry;
                                                                                                                                                                                                                            ' otherwise the next frame continues from the entry
                                                                                                                                                                                                                            ' after it.
                                                                                                                                                                                                                            Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                            Last_Loop_time_timeout = True
                                                                                                                                                                                                                            Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                            If Count_CANIDH13_temp <> (Count_CANIDH13_outputs - 1) Then

                                                                                                                                                                                                                                Exit For
                                                                                                                                                                                                                            Else
                                                                                                                                                                                                                                Just_finish_clock_location_timeout = True
                                                                                                                                                                                                                                Exit For
                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                    Next

                                                                                                                                                                                                                End If

' Reached by the input-list jumps when that list fills the frame, or by falling through after both
' lists. Frame 25 goes out with bytes 0-2047 as they now stand.
TryTransmitPromgramandDefaultData25frame:

                                                                                                                                                                                                                ' Frame number 25: byte lists plus the first part of
                                                                                                                                                                                                                ' the upper-ID lists.
                                                                                                                                                                                                                For retry_count = 0 To 3
                                                                                                                                                                                                                    If TransmitOneFrame(transmitBuf, 25, Program_Finished) Then
                                                                                                                                                                                                                        Exit For
                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                Next
                                                                                                                                                                                                                ' Four failed tries on frame 25 end the run.
                                                                                                                                                                                                                If retry_count > 3 Then
                                                                                                                                                                                                                    MsgBox("Fail to program in the 26th 2048 bytes")
                                                                                                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                                                                                                Else
                                                                                                                                                                                                                    If Program_Finished = True Then
                                                                                                                                                                                                                        MsgBox("Success!")
                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                        retry_count = 0

                                                                                                                                                                                                                        ' Frame 26 is a continuation frame. DataLength -1
                                                                                                                                                                                                                        ' makes the first write land on byte 0, and only the
                                                                                                                                                                                                                        ' pieces the flags from frame 25 mark as pending are
                                                                                                                                                                                                                        ' written.
                                                                                                                                                                                                                        DataLength = -1

                                                                                                                                                                                                                        ' Inputs pending: if frame 25 ended after a low
                                                                                                                                                                                                                        ' byte, the missing high byte goes to byte 0 and
                                                                                                                                                                                                                        ' DataLength becomes 0, which shifts the following
                                                                                                                                                                                                                        ' entries by one byte.
                                                                                                                                                                                                                        If Just_finish_clock_location_1 = False Then
                                                                                                                                                                                                                            If Last_Loop_time = False Then
                                                                                                                                                                                                                                ''The high byte of the aborted entry was not sent yet, send it first.
                                                                                                                                                                                                                                transmitBuf(0) = (CANIDH13_inputs(Abort_last_highbyte_index) >> 8) And &HFF
                                                                                                                                                                                                                                DataLength = 0
                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                            ' Remaining entries, from Abort_last_highbyte_index
                                                                                                                                                                                                                            ' + 1, go to DataLength + 1 + 2j, with j counting
                                                                                                                                                                                                                            ' from 0 in this frame. Example: a stop at entry 5
                                                                                                                                                                                                                            ' with its high byte sent, 8 entries in all: entries
                                                                                                                                                                                                                            ' 6 and 7 go to bytes 0-1 and 2-3, and afterwards
                                                                                                                                                                                                                            ' DataLength = -1 + 2 + (8 - 1 - 6) × 2 = 3. With
                                                                                                                                                                                                                            ' entry 5's high byte at byte 0 instead, they go to
                                                                                                                                                                                                                            ' 1-2 and 3-4, so a low byte can now fall on 2047.
                                                                                                                                                                                                                            For Count_CANIDH13_temp = Abort_last_highbyte_index + 1 To Count_CANIDH13_inputs - 1
                                                                                                                                                                                                                                transmitBuf(DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = (CANIDH13_inputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                                If (DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = 2047 Then
                                                                                                                                                                                                                                    Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                                    Last_Loop_time = False
                                                                                                                                                                                                                                    Just_finish_clock_location_1 = False
                                                                                                                                                                                                                                    GoTo TryTransmitPromgramandDefaultData26frame
                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                transmitBuf(DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = ((CANIDH13_inputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                                If (DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = 2047 Then

                                                                                                                                                                                                                                    ' A full frame again: the entry is complete, and the
                                                                                                                                                                                                                                    ' flags record whether entries remain for frame 27.
                                                                                                                                                                                                                                    Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                                    Last_Loop_time = True
                                                                                                                                                                                                                                    Just_finish_clock_location_1 = False
                                                                                                                                                                                                                                    If Abort_last_highbyte_index <> (Count_CANIDH13_inputs - 1) Then
                                                                                                                                                                                                                                        GoTo TryTransmitPromgramandDefaultData26frame
                                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                                        Just_finish_clock_location_1 = True
                                                                                                                                                                                                                                        GoTo TryTransmitPromgramandDefaultData26frame
                                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                            Next
                                                                                                                                                                                                                            '' Add previous data before abort 2047 lastcalculateindex(when abort, go far away from for index) * 2 is  to convert  1 char pointer move to 1 byte pointer move.
                                                                                                                                                                                                                            DataLength = DataLength + 2 + ((Count_CANIDH13_inputs - 1 - (Abort_last_highbyte_index + 1)) * 2)
                                                                                                                                                                                                                        End If


                                                                                                                                                                                                                        ' Outputs pending: either cut in frame 25, or never
                                                                                                                                                                                                                        ' written there because the input list filled it. An
                                                                                                                                                                                                                        ' Abort_last_highbyte_index_output of -1 makes the
                                                                                                                                                                                                                        ' loop start at entry 0. Example: inputs finishing
                                                                                                                                                                                                                        ' at byte 3 put output entry 0 at bytes 4-5.
                                                                                                                                                                                                                        If Not Just_finish_clock_location_timeout AndAlso Count_CANIDH13_outputs > 0 Then

                                                                                                                                                                                                                            If Last_Loop_time_timeout = False Then
                                                                                                                                                                                                                                ' The high byte left over from the cut entry goes
                                                                                                                                                                                                                                ' right after the input bytes, and DataLength moves
                                                                                                                                                                                                                                ' onto it.
                                                                                                                                                                                                                                transmitBuf(DataLength + 1) = (CANIDH13_outputs(Abort_last_highbyte_index_output) >> 8) And &HFF
                                                                                                                                                                                                                                DataLength = DataLength + 1
                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                            ' The same stop rule at byte 2047 applies. The flags
                                                                                                                                                                                                                            ' it sets are what frame 27 reads.
                                                                                                                                                                                                                            For Count_CANIDH13_temp = Abort_last_highbyte_index_output + 1 To Count_CANIDH13_outputs - 1
                                                                                                                                                                                                                                transmitBuf(DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = (CANIDH13_outputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                                If (DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = 2047 Then
                                                                                                                                                                                                                                    Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                                    Last_Loop_time_timeout = False
                                                                                                                                                                                                                                    Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                                    Exit For
                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                transmitBuf(DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = ((CANIDH13_outputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                                If (DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = 2047 Then

                                                                                                                                                                                                                                    Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                                    Last_Loop_time_timeout = True
                                                                                                                                                                                                                                    Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                                    If Abort_last_highbyte_index_output <> (Count_CANIDH13_outputs - 1) Then

                                                                                                                                                                                                                                        Exit For
                                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                                        Just_finish_clock_location_timeout = True
                                                                                                                                                                                                                                        Exit For

                                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                            Next

                                                                                                                                                                                                                        End If
' Frame 26 send, reached from the input-list jumps or after the output loop.
TryTransmitPromgramandDefaultData26frame:
                                                                                                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                                                                                                            If TransmitOneFrame(transmitBuf, 26, Program_Finished) Then
                                                                                                                                                                                                                                Exit For
                                                                                                                                                                                                                            End If
                                                                                                                                                                                                                        Next
                                                                                                                                                                                                                        ' Four failed tries on frame 26 end the run.
                                                                                                                                                                                                                        If retry_count > 3 Then
                                                                                                                                                                                                                            MsgBox("Fail to program in the 27th 2048 bytes")
                                                                                                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                                                                                                        Else
                                                                                                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                                                                                                MsgBox("Success!")
                                                                                                                                                                                                                            Else
                                                                                                                                                                                                                                retry_count = 0

                                                                                                                                                                                                                                ' Frame 27 repeats the continuation logic with the
                                                                                                                                                                                                                                ' flags as they stand after frame 26, and its jumps
                                                                                                                                                                                                                                ' lead to the frame 27 send.
                                                                                                                                                                                                                                DataLength = -1

                                                                                                                                                                                                                                ' Example: if frame 26 stopped on a low byte, frame
                                                                                                                                                                                                                                ' 27 opens with that entry's high byte at byte 0 and
                                                                                                                                                                                                                                ' the next entry at bytes 1-2.
                                                                                                                                                                                                                                If Just_finish_clock_location_1 = False Then
                                                                                                                                                                                                                                    If Last_Loop_time = False Then
                                                                                                                                                                                                                                        transmitBuf(0) = (CANIDH13_inputs(Abort_last_highbyte_index) >> 8) And &HFF
                                                                                                                                                                                                                                        DataLength = 0
                                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                                    ' Entries continue from the one after the recorded
                                                                                                                                                                                                                                    ' stop, with j again counting from 0 in this frame.
                                                                                                                                                                                                                                    For Count_CANIDH13_temp = Abort_last_highbyte_index + 1 To Count_CANIDH13_inputs - 1
                                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = (CANIDH13_inputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                                        If (DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = 2047 Then
                                                                                                                                                                                                                                            Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                                            Last_Loop_time = False
                                                                                                                                                                                                                                            Just_finish_clock_location_1 = False
                                                                                                                                                                                                                                            GoTo TryTransmitPromgramandDefaultData27frame
                                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                                        transmitBuf(DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = ((CANIDH13_inputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                                        If (DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = 2047 Then

                                                                                                                                                                                                                                            ' A high byte on 2047 completes the entry; the flags
                                                                                                                                                                                                                                            ' decide what frame 28 continues.
                                                                                                                                                                                                                                            Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                                            Last_Loop_time = True
                                                                                                                                                                                                                                            Just_finish_clock_location_1 = False
                                                                                                                                                                                                                                            If Abort_last_highbyte_index <> (Count_CANIDH13_inputs - 1) Then
                                                                                                                                                                                                                                                GoTo TryTransmitPromgramandDefaultData27frame
                                                                                                                                                                                                                                            Else
                                                                                                                                                                                                                                                Just_finish_clock_location_1 = True
                                                                                                                                                                                                                                                GoTo TryTransmitPromgramandDefaultData27frame
                                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                                    Next
                                                                                                                                                                                                                                    '' Add previous data before abort 2048 lastcalculateindex(when abort, go far away from for index) * 2 is  to convert  1 char pointer move to 1 byte pointer move.
                                                                                                                                                                                                                                    DataLength = DataLength + 2 + ((Count_CANIDH13_inputs - 1 - (Abort_last_highbyte_index + 1)) * 2)
                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                ' Output continuation for frame 27, gated and
                                                                                                                                                                                                                                ' positioned exactly as in frame 26.
                                                                                                                                                                                                                                If Not Just_finish_clock_location_timeout AndAlso Count_CANIDH13_outputs > 0 Then

                                                                                                                                                                                                                                    If Last_Loop_time_timeout = False Then
                                                                                                                                                                                                                                        transmitBuf(DataLength + 1) = (CANIDH13_outputs(Abort_last_highbyte_index_output) >> 8) And &HFF
                                                                                                                                                                                                                                        DataLength = DataLength + 1
                                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                                    ' Output entries resume from the entry after
                                                                                                                                                                                                                                    ' Abort_last_highbyte_index_output.
                                                                                                                                                                                                                                    For Count_CANIDH13_temp = Abort_last_highbyte_index_output + 1 To Count_CANIDH13_outputs - 1
                                                                                                                                                                                                                                        transmitBuf(DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = (CANIDH13_outputs(Count_CANIDH13_temp) And &HFF)

                                                                                                                                                                                                                                        If (DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = 2047 Then
                                                                                                                                                                                                                                            Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                                            Last_Loop_time_timeout = False
                                                                                                                                                                                                                                            Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                                            Exit For
                                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                                        transmitBuf(DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = ((CANIDH13_outputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                                        If (DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = 2047 Then

                                                                                                                                                                                                                                            Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                                            Last_Loop_time_timeout = True
                                                                                                                                                                                                                                            Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                                            If Abort_last_highbyte_index_output <> (Count_CANIDH13_outputs - 1) Then

                                                                                                                                                                                                                                                Exit For
                                                                                                                                                                                                                                            Else
                                                                                                                                                                                                                                                Just_finish_clock_location_timeout = True
                                                                                                                                                                                                                                                Exit For

                                                                                                                                                                                                                                            End If
                                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                                    Next

                                                                                                                                                                                                                                End If
' Frame 27 send.
TryTransmitPromgramandDefaultData27frame:
                                                                                                                                                                                                                                For retry_count = 0 To 3
                                                                                                                                                                                                                                    If TransmitOneFrame(transmitBuf, 27, Program_Finished) Then
                                                                                                                                                                                                                                        Exit For
                                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                                Next
                                                                                                                                                                                                                                ' Four failed tries on frame 27 end the run.
                                                                                                                                                                                                                                If retry_count > 3 Then
                                                                                                                                                                                                                                    MsgBox("Fail to program in the 28th 2048 bytes")
                                                                                                                                                                                                                                    GoTo ExitAndEnableButton
                                                                                                                                                                                                                                Else


                                                                                                                                                                                                                                    If Program_Finished = True Then
                                                                                                                                                                                                                                        MsgBox("Success!")
                                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                                        retry_count = 0

                                                                                                                                                                                                                                        ' Frame 28 is the last continuation frame, built the
                                                                                                                                                                                                                                        ' same way from the flags after frame 27. Nothing
                                                                                                                                                                                                                                        ' would follow it to carry entries that still do not
                                                                                                                                                                                                                                        ' fit.
                                                                                                                                                                                                                                        DataLength = -1

                                                                                                                                                                                                                                        ' Input-list continuation for frame 28, starting at
                                                                                                                                                                                                                                        ' byte 0.
                                                                                                                                                                                                                                        If Just_finish_clock_location_1 = False Then
                                                                                                                                                                                                                                            If Last_Loop_time = False Then
                                                                                                                                                                                                                                                transmitBuf(0) = (CANIDH13_inputs(Abort_last_highbyte_index) >> 8) And &HFF
                                                                                                                                                                                                                                                DataLength = 0
                                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                                            ' The jumps inside this loop go straight to the
                                                                                                                                                                                                                                            ' frame 28 send.
                                                                                                                                                                                                                                            For Count_CANIDH13_temp = Abort_last_highbyte_index + 1 To Count_CANIDH13_inputs - 1
                                                                                                                                                                                                                                                transmitBuf(DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = (CANIDH13_inputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                                                If (DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = 2047 Then
                                                                                                                                                                                                                                                    Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                                                    Last_Loop_time = False
                                                                                                                                                                                                                                                    Just_finish_clock_location_1 = False
                                                                                                                                                                                                                                                    GoTo TryTransmitPromgramandDefaultData28frame
                                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                                transmitBuf(DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = ((CANIDH13_inputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                                                If (DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index + 1)) * 2)) = 2047 Then

                                                                                                                                                                                                                                                    Abort_last_highbyte_index = Count_CANIDH13_temp
                                                                                                                                                                                                                                                    Last_Loop_time = True
                                                                                                                                                                                                                                                    Just_finish_clock_location_1 = False
                                                                                                                                                                                                                                                    If Abort_last_highbyte_index <> (Count_CANIDH13_inputs - 1) Then
                                                                                                                                                                                                                                                        GoTo TryTransmitPromgramandDefaultData28frame
                                                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                                                        Just_finish_clock_location_1 = True
                                                                                                                                                                                                                                                        GoTo TryTransmitPromgramandDefaultData28frame
                                                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                            Next
                                                                                                                                                                                                                                            ' Add previous data before abort 2048 lastcalculateindex(when abort, go far away from for index) * 2 is  to convert  1 char pointer move to 1 byte pointer move.
                                                                                                                                                                                                                                            DataLength = DataLength + 2 + ((Count_CANIDH13_inputs - 1 - (Abort_last_highbyte_index + 1)) * 2)
                                                                                                                                                                                                                                        End If
                                                                                                                                                                                                                                        ' Output-list continuation for frame 28, placed
                                                                                                                                                                                                                                        ' after any input bytes written above.
                                                                                                                                                                                                                                        If Not Just_finish_clock_location_timeout AndAlso Count_CANIDH13_outputs > 0 Then

                                                                                                                                                                                                                                            If Last_Loop_time_timeout = False Then
                                                                                                                                                                                                                                                transmitBuf(DataLength + 1) = (CANIDH13_outputs(Abort_last_highbyte_index_output) >> 8) And &HFF
                                                                                                                                                                                                                                                DataLength = DataLength + 1
                                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                                            ' Output entries resume from the entry after the
                                                                                                                                                                                                                                            ' recorded stop.
                                                                                                                                                                                                                                            For Count_CANIDH13_temp = Abort_last_highbyte_index_output + 1 To Count_CANIDH13_outputs - 1
                                                                                                                                                                                                                                                transmitBuf(DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = (CANIDH13_outputs(Count_CANIDH13_temp) And &HFF)
                                                                                                                                                                                                                                                If (DataLength + 1 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = 2047 Then
                                                                                                                                                                                                                                                    Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                                                    Last_Loop_time_timeout = False
                                                                                                                                                                                                                                                    Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                                                    Exit For
                                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                                transmitBuf(DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = ((CANIDH13_outputs(Count_CANIDH13_temp) >> 8) And &HFF)

                                                                                                                                                                                                                                                If (DataLength + 2 + ((Count_CANIDH13_temp - (Abort_last_highbyte_index_output + 1)) * 2)) = 2047 Then

                                                                                                                                                                                                                                                    Abort_last_highbyte_index_output = Count_CANIDH13_temp
                                                                                                                                                                                                                                                    Last_Loop_time_timeout = True
                                                                                                                                                                                                                                                    Just_finish_clock_location_timeout = False
                                                                                                                                                                                                                                                    If Abort_last_highbyte_index_output <> (Count_CANIDH13_outputs - 1) Then

                                                                                                                                                                                                                                                        Exit For
                                                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                                                        Just_finish_clock_location_timeout = True
                                                                                                                                                                                                                                                        Exit For

                                                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                                            Next

                                                                                                                                                                                                                                        End If
' Frame 28 send.
TryTransmitPromgramandDefaultData28frame:
                                                                                                                                                                                                                                        For retry_count = 0 To 3
                                                                                                                                                                                                                                            If TransmitOneFrame(transmitBuf, 28, Program_Finished) Then
                                                                                                                                                                                                                                                Exit For
                                                                                                                                                                                                                                            End If
                                                                                                                                                                                                                                        Next
                                                                                                                                                                                                                                        ' Four failed tries on the final frame end the run,
                                                                                                                                                                                                                                        ' and the port keeps its old settings.
                                                                                                                                                                                                                                        If retry_count > 3 Then
                                                                                                                                                                                                                                            MsgBox("Fail to program in the 29th 2048 bytes")
                                                                                                                                                                                                                                            GoTo ExitAndEnableButton
                                                                                                                                                                                                                                        Else
                                                                                                                                                                                                                                            ' If frame 28 goes through but Program_Finished
                                                                                                                                                                                                                                            ' stays False, the run reaches the exit label with
                                                                                                                                                                                                                                            ' no message.
                                                                                                                                                                                                                                            If Program_Finished = True Then
                                                                                                                                                                                                                                                MsgBox("Success!")

                                                                                                                                                                                                                                                ' Only this final-frame success adopts the new
                                                                                                                                                                                                                                                ' address and serial settings as current. A Success
                                                                                                                                                                                                                                                ' after any earlier frame leaves CommuParam's
                                                                                                                                                                                                                                                ' current values and the port as they were.
                                                                                                                                                                                                                                                CommuParam.CurrentAddr = CommuParam.NewAddr
                                                                                                                                                                                                                                                CommuParam.RS485Baudrate = CommuParam.RS485NewBaudrate
                                                                                                                                                                                                                                                CommuParam.Parity = CommuParam.NewParity
                                                                                                                                                                                                                                                CommuParam.StopBit = CommuParam.NewStopBit
                                                                                                                                                                                                                                                CommuParam.RS485Mode = CommuParam.RS485NewMode

                                                                                                                                                                                                                                                ' After Param2Form, the port is reopened with
                                                                                                                                                                                                                                                ' settings read from ParityComboBox, cmbStopbits and
                                                                                                                                                                                                                                                ' cmbRS485BaudRate.
                                                                                                                                                                                                                                                Param2Form()
                                                                                                                                                                                                                                                '' reset port and baudrate
                                                                                                                                                                                                                                                SerialPort1.Close()

                                                                                                                                                                                                                                                ' The port is closed here, and its settings take
                                                                                                                                                                                                                                                ' effect on Open. Parity index 0 is None, 1 Odd, 2
                                                                                                                                                                                                                                                ' Even; any other index keeps the previous parity.
                                                                                                                                                                                                                                                Select Case ParityComboBox.SelectedIndex
                                                                                                                                                                                                                                                    Case 0
                                                                                                                                                                                                                                                        SerialPort1.Parity = IO.Ports.Parity.None
                                                                                                                                                                                                                                                    Case 1
                                                                                                                                                                                                                                                        SerialPort1.Parity = IO.Ports.Parity.Odd
                                                                                                                                                                                                                                                    Case 2
                                                                                                                                                                                                                                                        SerialPort1.Parity = IO.Ports.Parity.Even
                                                                                                                                                                                                                                                End Select

                                                                                                                                                                                                                                                ' Stop-bit index 0 is one stop bit and 1 is two; any
                                                                                                                                                                                                                                                ' other index keeps the previous value.
                                                                                                                                                                                                                                                Select Case cmbStopbits.SelectedIndex
                                                                                                                                                                                                                                                    Case 0
                                                                                                                                                                                                                                                        SerialPort1.StopBits = IO.Ports.StopBits.One
                                                                                                                                                                                                                                                    Case 1
                                                                                                                                                                                                                                                        SerialPort1.StopBits = IO.Ports.StopBits.Two
                                                                                                                                                                                                                                                End Select

                                                                                                                                                                                                                                                ' Baud index 0-7 maps to 4800 up to 115200, with
                                                                                                                                                                                                                                                ' index 5 being 43000. Any other index keeps the old
                                                                                                                                                                                                                                                ' rate.
                                                                                                                                                                                                                                                Select Case cmbRS485BaudRate.SelectedIndex
                                                                                                                                                                                                                                                    Case 0
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 4800
                                                                                                                                                                                                                                                    Case 1
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 9600
                                                                                                                                                                                                                                                    Case 2
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 19200
                                                                                                                                                                                                                                                    Case 3
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 28800
                                                                                                                                                                                                                                                    Case 4
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 38400
                                                                                                                                                                                                                                                    Case 5
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 43000
                                                                                                                                                                                                                                                    Case 6
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 57600
                                                                                                                                                                                                                                                    Case 7
                                                                                                                                                                                                                                                        SerialPort1.BaudRate = 115200
                                                                                                                                                                                                                                                End Select
                                                                                                                                                                                                                                                ' The port reopens with the new settings.
                                                                                                                                                                                                                                                SerialPort1.Open()

                                                                                                                                                                                                                                            End If
                                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                                End If

                                                                                                                                                                                                                            End If

                                                                                                                                                                                                                        End If

                                                                                                                                                                                                                    End If

                                                                                                                                                                                                                End If

                                                                                                                                                                                                            End If

                                                                                                                                                                                                        End If

                                                                                                                                                                                                    End If

                                                                                                                                                                                                End If

                                                                                                                                                                                            End If

                                                                                                                                                                                        End If

                                                                                                                                                                                    End If

                                                                                                                                                                                End If

                                                                                                                                                                            End If

                                                                                                                                                                        End If

                                                                                                                                                                    End If

                                                                                                                                                                End If

                                                                                                                                                            End If

                                                                                                                                                        End If

                                                                                                                                                    End If

                                                                                                                                                End If

                                                                                                                                            End If

                                                                                                                                        End If
                                                                                                                                    End If

                                                                                                                                End If

                                                                                                                            End If

                                                                                                                        End If

                                                                                                                    End If

                                                                                                                End If

                                                                                                            End If

                                                                                                        End If

                                                                                                    End If

                                                                                                End If

                                                                                            End If

                                                                                        End If

                                                                                    End If

                                                                                End If

                                                                            End If

                                                                        End If

                                                                    End If

                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

' Every transfer-stage path lands here, either after a failure GoTo or by falling out of the
' nested Ifs. The validation exits before the transfer use Exit Sub instead and never changed the
' bar.
ExitAndEnableButton:

        btnProgram.Enabled = True
        btnProgram2.Enabled = True
        DisconnectBut.Enabled = True
        ' StopBits is reapplied from cmbStopbits on every path through here, including failure
        ' paths where the port was not reopened.
        SerialPort1.StopBits = IIf(cmbStopbits.SelectedIndex = 0, IO.Ports.StopBits.One, IO.Ports.StopBits.Two)
        ' The bar is hidden whether the transfer succeeded or not.
        StatusProgress.Visible = False
        ' Restores the Maximum saved before the 29-frame run.
        StatusProgress.Maximum = ProgressMaximum
    End Sub
#End Region

End Class
