Imports System.IO.Ports
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary


Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Handling DataError replaces the grid's default error dialog with a message box showing only
    ''' the exception's text.
    ''' </summary>
    Private Sub dgvOutputTable_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvOutputTable.DataError
        MsgBox(e.Exception.Message)
        e.Cancel = True
    End Sub


    ''' <summary>
    ''' Marks rows whose data reaches past 2048 from the first row's start. Column 0 is a start and
    ''' column 1 a length that is halved, because integer division binds tighter than + and -. Start
    ''' 2100, length 4 and first start 40 give 2100 + 2 - 40 = 2062, so that cell turns light green.
    ''' Row 0 is the base and the last grid row is left out; grids of two rows or fewer are not
    ''' checked.
    ''' </summary>
    Private Function OverAddressMaxRange() As Boolean
        Dim bOverRange As Boolean = False
        Dim nrows As Integer
        Dim i As Integer
        Dim dgvTable As DataGridView

        dgvTable = dgvInputTable
        nrows = dgvTable.Rows.Count()
        If nrows > 2 Then
            For i = 1 To nrows - 2
                If CInt(dgvTable.Rows(i).Cells(0).Value) + CInt(dgvTable.Rows(i).Cells(1).Value) \ 2 - CInt(dgvTable.Rows(0).Cells(0).Value) > 2048 Then

                    dgvTable.Rows(i).Cells(0).Style.BackColor = Color.LightGreen
                    bOverRange = True
                End If
            Next
        End If

        ' Runs the same check over the output grid, measured from that grid's own first row.
        dgvTable = dgvOutputTable
        nrows = dgvTable.Rows.Count()
        If nrows > 2 Then
            For i = 1 To nrows - 2
                If CInt(dgvTable.Rows(i).Cells(0).Value) + CInt(dgvTable.Rows(i).Cells(1).Value) \ 2 - CInt(dgvTable.Rows(0).Cells(0).Value) > 2048 Then
                    dgvTable.Rows(i).Cells(0).Style.BackColor = Color.LightGreen
                    bOverRange = True
                End If
            Next
        End If

        Return bOverRange
    End Function

    ''' <summary>
    ''' Assumes the rows are in ascending start order, as the column-0 sort in
    ''' cmbCANMode_SelectedIndexChanged leaves them, and that no compared cell is empty, since CInt
    ''' of DBNull throws. A row overlaps when its start plus half its length exceeds the next row's
    ''' start. Start 100, length 10 and next start 104 give 105 &gt; 104, so both rows' first two
    ''' cells turn yellow; ranges that only touch (105 against 105) pass.
    ''' </summary>
    Private Function OverlapModbusAddress() As Boolean
        'Suppose there is no empty addresss
        Dim bOverlapAddress As Boolean = False
        Dim nrows As Integer
        Dim i As Integer
        Dim dgvTable As DataGridView

        dgvTable = dgvInputTable
        nrows = dgvTable.Rows.Count()
        If nrows > 2 Then
            For i = 0 To nrows - 3
                If CInt(dgvTable.Rows(i).Cells(0).Value) + CInt(dgvTable.Rows(i).Cells(1).Value) \ 2 > CInt(dgvTable.Rows(i + 1).Cells(0).Value) Then
                    dgvTable.Rows(i).Cells(0).Style.BackColor = Color.Yellow
                    dgvTable.Rows(i).Cells(1).Style.BackColor = Color.Yellow
                    dgvTable.Rows(i + 1).Cells(0).Style.BackColor = Color.Yellow
                    dgvTable.Rows(i + 1).Cells(1).Style.BackColor = Color.Yellow
                    bOverlapAddress = True
                End If
            Next
        End If

        dgvTable = dgvOutputTable
        nrows = dgvTable.Rows.Count()
        If nrows > 2 Then
            For i = 0 To nrows - 3
                If CInt(dgvTable.Rows(i).Cells(0).Value) + CInt(dgvTable.Rows(i).Cells(1).Value) \ 2 > CInt(dgvTable.Rows(i + 1).Cells(0).Value) Then
                    dgvTable.Rows(i).Cells(0).Style.BackColor = Color.Yellow
                    dgvTable.Rows(i).Cells(1).Style.BackColor = Color.Yellow
                    dgvTable.Rows(i + 1).Cells(0).Style.BackColor = Color.Yellow
                    dgvTable.Rows(i + 1).Cells(1).Style.BackColor = Color.Yellow
                    bOverlapAddress = True
                End If
            Next
        End If
        Return bOverlapAddress
    End Function

    ''' <summary>
    ''' Clears every cell's colour first, so earlier green and yellow marks disappear. For both
    ''' grids, every row except the last is then checked. A cell that Convert.ToInt32 cannot
    ''' convert, such as DBNull or text, turns red, and the last column also turns red when it holds
    ''' 0. Returns True if any cell was marked.
    ''' </summary>
    Private Function EmptyElement_Table() As Boolean
        Dim NrowsElements As Integer
        Dim NColumns As Integer
        Dim bEmpty As Boolean
        Dim i, X As Integer
        Dim Dgv As DataGridView
        Dim CheckFC As Integer

        'De Highlight all cell
        For NrowsElements = 0 To dgvInputTable.Rows.Count() - 1
            ' Rows(0) is read only when at least one row exists, because the outer loop does not
            ' run for an empty grid.
            For NColumns = 0 To dgvInputTable.Rows(0).Cells.Count() - 1
                dgvInputTable.Rows(NrowsElements).Cells(NColumns).Style.BackColor = Color.Empty
            Next
        Next
        For NrowsElements = 0 To dgvOutputTable.Rows.Count() - 1
            For NColumns = 0 To dgvOutputTable.Rows(0).Cells.Count() - 1
                dgvOutputTable.Rows(NrowsElements).Cells(NColumns).Style.BackColor = Color.Empty
            Next
        Next
        bEmpty = False
        Dgv = dgvInputTable
        For X = 0 To 1
            If X = 0 Then
                Dgv = dgvInputTable
            Else
                Dgv = dgvOutputTable
            End If
            NrowsElements = Dgv.Rows.Count()
            If NrowsElements > 1 Then
                For i = 0 To NrowsElements - 2
                    For NColumns = 0 To Dgv.Rows(0).Cells.Count() - 1
                        ' Deselecting the cells keeps the grid's selection colour from hiding the
                        ' red marks.
                        Dgv.Rows(i).Cells(NColumns).Selected = False
                        Try
                            CheckFC = Convert.ToInt32(Dgv.Rows(i).Cells(NColumns).Value)
                        Catch ex As Exception
                            bEmpty = True
                            Dgv.Rows(i).Cells(NColumns).Style.BackColor = Color.Red
                        End Try

                        ' Only the last column refuses 0; in the other columns zero passes.
                        If NColumns = Dgv.Rows(0).Cells.Count() - 1 Then
                            If CheckFC = 0 Then
                                bEmpty = True
                                Dgv.Rows(i).Cells(NColumns).Style.BackColor = Color.Red
                            End If
                        End If
                    Next
                Next
            End If
        Next

        Return bEmpty
    End Function


    ''' <summary>
    ''' Clears every cell's colour in the same way as the start of EmptyElement_Table, so the user
    ''' can remove the marks by hand.
    ''' </summary>
    Private Sub btnDeHighLight_Click(sender As System.Object, e As System.EventArgs) Handles btnDeHighLight.Click
        Dim NrowsElements As Integer
        Dim NColumns As Integer
        For NrowsElements = 0 To dgvInputTable.Rows.Count() - 1
            For NColumns = 0 To dgvInputTable.Rows(0).Cells.Count() - 1
                dgvInputTable.Rows(NrowsElements).Cells(NColumns).Style.BackColor = Color.Empty
            Next
        Next
        For NrowsElements = 0 To dgvOutputTable.Rows.Count() - 1
            For NColumns = 0 To dgvOutputTable.Rows(0).Cells.Count() - 1
                dgvOutputTable.Rows(NrowsElements).Cells(NColumns).Style.BackColor = Color.Empty
            Next
        Next
    End Sub
    ''' <summary>
    ''' Writes seven objects in a fixed order: the ParameterCOM, then the J1939, 11-bit and 29-bit
    ''' input tables, then the same three output tables. OpenToolStripMenuItem_Click and
    ''' btnDefault_Click read them back by position, so this order must match theirs. The chosen
    ''' path is kept in FileName, so later plain saves go to the same file.
    ''' </summary>
    Private Sub SaveASToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveASToolStripMenuItem.Click

        Dim saveDialog As New SaveFileDialog
        Dim outStrm As IO.FileStream
        Dim formatter As BinaryFormatter

        saveDialog.Filter = "Config File(*.cfg)|*.cfg"
        saveDialog.FilterIndex = 0
        If saveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The form's values are taken before the file is opened, so that a value that
            ' does not convert leaves no file behind.
            Form2Param()
            FileName = saveDialog.FileName

            ' OpenFile opens the chosen file for writing, creating it or replacing its contents.
            outStrm = saveDialog.OpenFile
            formatter = New BinaryFormatter()
            'next, write objects to disk with the serialize method of
            'BinaryFormatter, then close stream

            formatter.Serialize(outStrm, CommuParam)

            formatter.Serialize(outStrm, inputData_J1939)
            formatter.Serialize(outStrm, inputData_CAN_11)
            formatter.Serialize(outStrm, inputData_CAN_29)
            formatter.Serialize(outStrm, outputData_J1939)
            formatter.Serialize(outStrm, outputData_CAN_11)
            formatter.Serialize(outStrm, outputData_CAN_29)

            ' Closing the stream flushes the serialized bytes to disk.
            outStrm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Copies CommuParam into the controls and binds the six tables. Setting Text in code raises no
    ''' Validating or Validated events, so the fields derived from the NAME bytes are recomputed
    ''' here the same way the txtName handlers do it. Setting cmbCANMode.SelectedIndex fires its
    ''' change handler, which enables the controls for that mode. Every stored index must be valid
    ''' for its combo box.
    ''' </summary>
    Private Sub Param2Form()
        '1. Modbus serial com params
        PortNameTextBox.Text = CommuParam.ComPort
        '1.1 RS485 Modbus Baudrate
        cmbRS485BaudRate.SelectedIndex = CommuParam.RS485Baudrate
        'New RS485 baudrate
        cmbRS485NewBaudRate.SelectedIndex = CommuParam.RS485NewBaudrate

        '1.2 Modbus stopbit
        cmbStopbits.SelectedIndex = CommuParam.StopBit
        cmbNewStopbits.SelectedIndex = CommuParam.NewStopBit
        '1.3 Parity
        ParityComboBox.SelectedIndex = CommuParam.Parity
        cmbNewParityComboBox.SelectedIndex = CommuParam.NewParity
        '1.4 Modbus address
        txtCurrentModbusAddr.Text = Convert.ToString(CommuParam.CurrentAddr)
        txtNewModbusAddr.Text = Convert.ToString(CommuParam.NewAddr)
        '1.5 Modbus Data Mode - RTU/ASCII
        cmbCurrentModbusMode.SelectedIndex = CommuParam.RS485Mode
        cmbNewModbusMode.SelectedIndex = CommuParam.RS485NewMode

        '2. Select either RS422, RS485 or RS232
        Select Case CommuParam.PhysicalPortMode
            ' 0 is RS485, 1 RS422 and 2 RS232, the mapping Form2Param uses; any other value
            ' changes no radio button.
            Case 0
                rdoRS485.Checked = True
            Case 1
                rdoRS422.Checked = True
            Case 2
                rdoRS232.Checked = True
        End Select

        '3. CAN params
        '3.1 Baudrate
        cmbCANBaudrate.SelectedIndex = CommuParam.CANBaudrate
        '3.2 Mode
        cmbCANMode.SelectedIndex = CommuParam.CANMode
        '3.3 Data Endiann
        cmbCANEndian.SelectedIndex = CommuParam.CANDataEndian
        '4 J1939 params
        '4.1 J1939 source address
        txtJ1939Address.Text = Convert.ToString(CommuParam.J1939Addr)
        '4.2 SA
        chkEnableAddressClaim.Checked = CommuParam.EnableJ1939AdrClaim
        '4.3 J1939 Name 8->1
        txtName8.Text = Convert.ToString(CommuParam.J1939Name8, 16)
        Dim NameField As UInt16
        Dim Name3Byte As UInt16
        'Arbitrary capable
        NameField = Convert.ToUInt16(txtName8.Text, 16)
        ' Decodes txtName8 as txtName8_Validated does: bit 7 for the check box, bits 4-6 for the
        ' industry group and bits 0-3 for the vehicle system instance.
        If (NameField And &H80) = &H80 Then
            chkArbitraryAddrCapable.Checked = True
        Else
            chkArbitraryAddrCapable.Checked = False
        End If

        'Industry Group
        cmbIndustryGroup.SelectedIndex = (NameField >> 4) And 7

        'Vehicle System Instance
        cmbVehicleSystemInstance.SelectedIndex = NameField And 15

        txtName7.Text = Convert.ToString(CommuParam.J1939Name7, 16)
        NameField = Convert.ToUInt16(txtName7.Text, 16)
        NameField = NameField >> 1
        txtVehicleSystem.Text = UCase(Convert.ToString(NameField))

        txtName6.Text = Convert.ToString(CommuParam.J1939Name6, 16)
        NameField = Convert.ToUInt16(txtName6.Text, 16)
        txtFunction.Text = UCase(Convert.ToString(NameField))

        txtName5.Text = Convert.ToString(CommuParam.J1939Name5, 16)
        NameField = Convert.ToUInt16(txtName5.Text, 16)
        txtFunctionInstance.Text = UCase(Convert.ToString(NameField >> 3))
        cmbECUInstance.SelectedIndex = NameField And 7

        txtName4.Text = Convert.ToString(CommuParam.J1939Name4, 16)
        ' The manufacturer code is built in two steps because its bits come from two bytes. First
        ' Name4 gives bits 3-10 while the old low three bits are kept; then Name3's top three bits
        ' replace those low bits. txtMfgCode must already hold a decimal number, because its old
        ' value is parsed first.
        NameField = Convert.ToUInt16(txtMfgCode.Text)
        NameField = NameField And 7
        NameField = NameField Or (Convert.ToUInt16(txtName4.Text, 16) << 3)
        txtMfgCode.Text = UCase(Convert.ToString(NameField))

        txtName3.Text = Convert.ToString(CommuParam.J1939Name3, 16)
        Name3Byte = Convert.ToUInt16(txtName3.Text, 16)
        Dim NamePart As UInt16
        NamePart = Convert.ToUInt16(txtMfgCode.Text)
        NamePart = NamePart And &HFF8
        NamePart = NamePart Or Name3Byte >> 5
        txtMfgCode.Text = Convert.ToString(NamePart)

        ' The identity is rebuilt one byte at a time, as in the txtName3, txtName2 and txtName1
        ' handlers, and each step clears only its own slot. Bits 16-20 come from Name3's low five
        ' bits, then bits 8-15 from Name2 and bits 0-7 from Name1. Name3 &H2A, Name2 &H34 and
        ' Name1 &H56 give 655360 + 13312 + 86 = 668758.
        Dim Identity As UInt32
        'Identity
        Identity = Convert.ToUInt32(txtIdentity.Text)
        Identity = Identity And &HFFFF&
        Dim IdentityHigh As UInt32
        IdentityHigh = Name3Byte And &H1F
        Identity = Identity Or (IdentityHigh << 16)
        txtIdentity.Text = Convert.ToString(Identity)


        txtName2.Text = Convert.ToString(CommuParam.J1939Name2, 16)
        Identity = Convert.ToUInt32(txtIdentity.Text)
        Identity = Identity And &H1F00FF
        NamePart = Convert.ToUInt16(txtName2.Text, 16)
        ' NamePart is UInt16, so the shift by 8 fits as long as Name2 is at most &HFF.
        NamePart = NamePart << 8
        Identity = Identity Or NamePart
        txtIdentity.Text = Convert.ToString(Identity)

        txtName1.Text = Convert.ToString(CommuParam.J1939Name1, 16)
        Identity = Convert.ToUInt32(txtIdentity.Text)
        Identity = Identity And &H1FFF00
        NamePart = Convert.ToUInt16(txtName1.Text, 16)
        Identity = Identity Or NamePart
        txtIdentity.Text = Convert.ToString(Identity)

        'CAN packet Inut/output
        Select Case cmbCANMode.SelectedIndex
            ' The grids are bound here for every mode. Setting cmbCANMode.SelectedIndex to its
            ' current value raises no SelectedIndexChanged, and the handler would then not rebind
            ' the grids to the freshly loaded tables.
            Case 0
                dgvInputTable.DataSource = inputData_J1939
                dgvOutputTable.DataSource = outputData_J1939
            Case 1
                dgvInputTable.DataSource = inputData_CAN_11
                dgvOutputTable.DataSource = outputData_CAN_11
            Case 2
                dgvInputTable.DataSource = inputData_CAN_29
                dgvOutputTable.DataSource = outputData_CAN_29
        End Select
    End Sub
    ''' <summary>
    ''' Does the reverse of Param2Form for the settings. The NAME bytes are read from their hex
    ''' boxes only, because the Validated handlers have already folded the derived fields into those
    ''' bytes. RS232 (2) is stored whenever neither RS485 nor RS422 is checked. Convert.ToInt32
    ''' throws on a box that holds no number, which is why both save handlers call this before
    ''' opening the file.
    ''' </summary>
    Private Sub Form2Param()
        '1. Modbus serial com params
        CommuParam.ComPort = PortNameTextBox.Text
        '1.1 RS485 Modbus Baudrate
        CommuParam.RS485Baudrate = cmbRS485BaudRate.SelectedIndex
        'New RS485 baudrate
        CommuParam.RS485NewBaudrate = cmbRS485NewBaudRate.SelectedIndex

        '1.2 Modbus stopbit
        CommuParam.StopBit = cmbStopbits.SelectedIndex
        CommuParam.NewStopBit = cmbNewStopbits.SelectedIndex
        '1.3 Parity
        CommuParam.Parity = ParityComboBox.SelectedIndex
        CommuParam.NewParity = cmbNewParityComboBox.SelectedIndex
        '1.4 Modbus address
        CommuParam.CurrentAddr = Convert.ToInt32(txtCurrentModbusAddr.Text)
        CommuParam.NewAddr = Convert.ToInt32(txtNewModbusAddr.Text)
        '1.5 Modbus Data Mode - RTU/ASCII
        CommuParam.RS485Mode = cmbCurrentModbusMode.SelectedIndex
        CommuParam.RS485NewMode = cmbNewModbusMode.SelectedIndex
        '2. Select either RS422, RS485 or RS232
        CommuParam.PhysicalPortMode = IIf(rdoRS485.Checked = True, 0, IIf(rdoRS422.Checked = True, 1, 2))

        '3. CAN params
        '3.1 Baudrate
        CommuParam.CANBaudrate = cmbCANBaudrate.SelectedIndex
        '3.2 Mode
        CommuParam.CANMode = cmbCANMode.SelectedIndex
        '3.3 Data Endiann
        CommuParam.CANDataEndian = cmbCANEndian.SelectedIndex
        '4 J1939 params
        '4.1 J1939 source address
        CommuParam.J1939Addr = Convert.ToInt32(txtJ1939Address.Text)
        '4.2 J1939 enable address claim
        CommuParam.EnableJ1939AdrClaim = chkEnableAddressClaim.Checked
        '4.3 J1939 Name
        CommuParam.J1939Name8 = Convert.ToInt32(txtName8.Text, 16)
        CommuParam.J1939Name7 = Convert.ToInt32(txtName7.Text, 16)
        CommuParam.J1939Name6 = Convert.ToInt32(txtName6.Text, 16)
        CommuParam.J1939Name5 = Convert.ToInt32(txtName5.Text, 16)
        CommuParam.J1939Name4 = Convert.ToInt32(txtName4.Text, 16)
        CommuParam.J1939Name3 = Convert.ToInt32(txtName3.Text, 16)
        CommuParam.J1939Name2 = Convert.ToInt32(txtName2.Text, 16)
        CommuParam.J1939Name1 = Convert.ToInt32(txtName1.Text, 16)
    End Sub
    ''' <summary>
    ''' Reads back the seven objects in the order the save handlers write them. Each Deserialize
    ''' result is assigned without a cast, so an object of the wrong type in a slot throws
    ''' InvalidCastException during the assignment.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim openDialog As New OpenFileDialog
        Dim inStrm As IO.FileStream
        Dim formatter As BinaryFormatter


        openDialog.Filter = "Config File(*.cfg)|*.cfg"
        openDialog.FilterIndex = 0

        If openDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FileName = openDialog.FileName

            inStrm = openDialog.OpenFile
            ' The Using block closes the stream even when a read throws.
            Using inStrm

                formatter = New BinaryFormatter() With {.Binder = New CfgBinder}
                'next, read objects from disk with the deserialize method of
                'BinaryFormatter, reading only the types that Save writes
                CommuParam = formatter.Deserialize(inStrm)
                inputData_J1939 = formatter.Deserialize(inStrm)

                inputData_CAN_11 = formatter.Deserialize(inStrm)
                inputData_CAN_29 = formatter.Deserialize(inStrm)
                outputData_J1939 = formatter.Deserialize(inStrm)


                outputData_CAN_11 = formatter.Deserialize(inStrm)
                outputData_CAN_29 = formatter.Deserialize(inStrm)

                'Param to form
                Param2Form()
            End Using
        End If
    End Sub


    ''' <summary>
    ''' In Visual Basic an empty string also compares equal to Nothing, so an empty FileName also
    ''' goes to Save As.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If FileName = Nothing Then
            'show save as dialog
            SaveASToolStripMenuItem_Click(sender, e)
        Else
            ' The form's values are taken before the file is emptied, so that a value that
            ' does not convert leaves the file as it was.
            Form2Param()
            ' FileMode.Create empties an existing file before the objects are written.
            Dim outStrm As New IO.FileStream(FileName, FileMode.Create, FileAccess.Write)
            Dim formatter As New BinaryFormatter
            'dump objects to disk

            formatter.Serialize(outStrm, CommuParam)

            formatter.Serialize(outStrm, inputData_J1939)
            formatter.Serialize(outStrm, inputData_CAN_11)
            formatter.Serialize(outStrm, inputData_CAN_29)
            formatter.Serialize(outStrm, outputData_J1939)
            formatter.Serialize(outStrm, outputData_CAN_11)
            formatter.Serialize(outStrm, outputData_CAN_29)

            ' Closing the stream flushes the serialized bytes to disk.
            outStrm.Close()
        End If
    End Sub

    ''' <summary>
    ''' ShowDialog makes the About box modal; this handler continues only after OK closes it.
    ''' </summary>
    Private Sub AboutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim iFrm As AboutBox1
        iFrm = New AboutBox1
        iFrm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Probes every address from 1 to 255 with a one-register function 4 read. It asks first at
    ''' register 39100 for JBus, then, only for addresses up to 247, at register 9100 for Modbus.
    ''' The first valid reply stops the scan and sets txtCurrentModbusAddr and the mode: 1 for JBus,
    ''' 0 for Modbus. Meanwhile the program, disconnect and scan buttons are disabled, and the
    ''' progress bar's maximum is saved and restored afterward.
    ''' </summary>
    Private Sub btnScanModbusID_Click(sender As System.Object, e As System.EventArgs) Handles btnScanModbusID.Click
        Dim RegLen As UInt16
        Dim pRegID As Integer
        Dim ProgressMaximum As Integer
        Dim bfound As Boolean

        DisconnectBut.Enabled = False
        btnScanModbusID.Enabled = False
        btnProgram.Enabled = False
        btnProgram2.Enabled = False

        ProgressMaximum = StatusProgress.Maximum
        StatusProgress.Maximum = 255
        StatusProgress.Value = 1
        StatusProgress.Visible = True
        ' TransmitOneFrame also uses ReadTimeout as its reply window.
        SerialPort1.ReadTimeout = 300

        ' SendBuffer holds nine bytes, one more than the eight that Prepare_ModbusRequestData
        ' writes. RcvBuffer holds 257 bytes.
        Dim SendBuffer(8) As Byte
        Dim RcvBuffer(256) As Byte

        bfound = False
        For pRegID = 1 To 255
            StatusProgress.Value = pRegID
            ' DoEvents lets the progress bar repaint between the blocking sleeps.
            Application.DoEvents()

            'Send J1939 mode
            RegLen = Prepare_ModbusRequestData(SendBuffer, Convert.ToByte(pRegID), 4, 39100, 1)

            SerialPort1.DiscardInBuffer()
            SerialPort1.DiscardOutBuffer()
            SerialPort1.Write(SendBuffer, 0, RegLen)
            ' The reply is not awaited beyond this pause. Only bytes already in the input buffer
            ' after 56 ms are read.
            Threading.Thread.Sleep(56)
            RegLen = 0
            Do While SerialPort1.BytesToRead > 0
                RcvBuffer(RegLen) = SerialPort1.ReadByte
                RegLen = RegLen + 1
            Loop
            ' At least two bytes are needed before VerifyModbusResponse subtracts 2 from the
            ' length for the CRC.
            If RegLen > 1 Then
                If VerifyModbusResponse(RcvBuffer, RegLen, Convert.ToByte(pRegID), 4) = True Then
                    MsgBox("JBus Address has found, it is " & pRegID)
                    If bfound = False Then
                        txtCurrentModbusAddr.Text = pRegID
                        cmbCurrentModbusMode.SelectedIndex = 1
                    End If
                    bfound = True
                    Exit For
                End If
            End If

            Threading.Thread.Sleep(10)

            ' 247 is the same limit that txtCurrentModbusAddr_Validating applies in mode 0.
            If pRegID <= 247 Then
                RegLen = Prepare_ModbusRequestData(SendBuffer, Convert.ToByte(pRegID), 4, 9100, 1)
                ' Only the output buffer is cleared here, because the read loop above has already
                ' drained the input buffer.
                SerialPort1.DiscardOutBuffer()
                SerialPort1.Write(SendBuffer, 0, RegLen)
                Threading.Thread.Sleep(56)
                RegLen = 0
                Do While SerialPort1.BytesToRead > 0
                    RcvBuffer(RegLen) = SerialPort1.ReadByte
                    RegLen = RegLen + 1
                Loop
                If RegLen > 1 Then
                    If VerifyModbusResponse(RcvBuffer, RegLen, Convert.ToByte(pRegID), 4) = True Then
                        MsgBox("Modbus Address has found, it is " & pRegID)
                        If bfound = False Then
                            txtCurrentModbusAddr.Text = pRegID
                            cmbCurrentModbusMode.SelectedIndex = 0
                        End If
                        bfound = True
                        Exit For
                    End If
                End If
            End If

            Threading.Thread.Sleep(10)
        Next
        If bfound = False Then
            MsgBox("Modbus/JBus Address has not found, Please check baudrate and parity/Stop bit or hardware ")
        End If

        ' Index 0 of cmbStopbits gives one stop bit; any other index gives two.
        SerialPort1.StopBits = IIf(cmbStopbits.SelectedIndex = 0, StopBits.One, StopBits.Two)
        StatusProgress.Visible = False
        StatusProgress.Maximum = ProgressMaximum
        DisconnectBut.Enabled = True
        btnProgram.Enabled = True
        btnProgram2.Enabled = True
        btnScanModbusID.Enabled = True
    End Sub
    'Use simulation crc calculation, using table
    Public Function MODBUSReturnCRC(ByVal data() As Byte, ByVal length As UInt16) As UInt16
        ' Table-driven Modbus CRC-16 over the first length bytes of data. Each byte is XORed with
        ' the running low byte to index the two tables, which yield the next pair. The result
        ' carries uchCRCHi in bits 8-15. Frames send the low byte first, as
        ' Prepare_ModbusRequestData writes it and VerifyModbusResponse reads it.
        Dim uchCRCHi As Byte = &HFFS 'high CRC byte initialization
        Dim uchCRCLo As Byte = &HFFS 'low CRC byte initialization
        Dim uIndex As Byte            'will index into CRC lookup Table
        Dim dataIndex As UInt16

        dataIndex = 0
        ' length is passed ByVal, so counting it down leaves the caller's value alone. A length of
        ' 0 returns &HFFFF.
        Do While (length > 0) '  pass through message buffer
            length = length - 1
            uIndex = uchCRCLo Xor data(dataIndex)
            dataIndex = dataIndex + 1
            uchCRCLo = uchCRCHi Xor CRCTableHi(uIndex)  'calculate the CRC
            uchCRCHi = CRCTableLo(uIndex)
        Loop

        MODBUSReturnCRC = (CType(uchCRCHi, UInt16) << 8) Or uchCRCLo
    End Function

    ''' <summary>
    ''' Builds an eight-byte request for function 3, 4 or 6: address, function, start high and low
    ''' byte, quantity or value high and low byte, then the CRC with its low byte first. It returns
    ''' the length, or 0 for any other code, leaving Req untouched in that case. Address 1, function
    ''' 4, start 9100 (&amp;H238C) and quantity 1 give 01 04 23 8C 00 01 plus two CRC bytes. Req
    ''' needs at least eight bytes.
    ''' </summary>
    Public Function Prepare_ModbusRequestData(ByRef Req() As Byte, ByVal Addr As Byte, ByVal FC As Byte, ByVal StartAddr As UInt16, ByVal qty_Reg_or_value As UInt16) As UInt16
        Dim CRCcode As UInt16
        Select Case FC
            Case &H3S, &H4S 'Read Holding/Input Register
                Req(0) = Addr
                Req(1) = FC
                Req(2) = StartAddr >> 8
                Req(3) = (StartAddr And &HFFS)
                Req(4) = qty_Reg_or_value >> 8
                Req(5) = (qty_Reg_or_value And &HFFS)
                CRCcode = MODBUSReturnCRC(Req, 6)
                Req(6) = (CRCcode And &HFFS)
                Req(7) = CRCcode >> 8
                Prepare_ModbusRequestData = 8
            Case &H6S 'preset single register
                Req(0) = Addr
                Req(1) = FC
                Req(2) = StartAddr >> 8
                Req(3) = (StartAddr And &HFFS)
                Req(4) = qty_Reg_or_value >> 8
                Req(5) = (qty_Reg_or_value And &HFFS)
                CRCcode = MODBUSReturnCRC(Req, 6)
                Req(6) = (CRCcode And &HFFS)
                Req(7) = CRCcode >> 8
                Prepare_ModbusRequestData = 8
            Case &H5S
                Prepare_ModbusRequestData = 0
            Case Else
                Prepare_ModbusRequestData = 0
        End Select
    End Function


    ''' <summary>
    ''' Checks the CRC over all but the last two bytes against those two, low byte first, then the
    ''' address in byte 0 and the function in byte 1. A Modbus exception reply has bit 7 of the
    ''' function set, so it fails the function check and is treated like no answer. Len must be at
    ''' least 2.
    ''' </summary>
    Public Function VerifyModbusResponse(ByRef Response() As Byte, ByVal Len As UInt16, ByVal Adr As Byte, ByVal FC As Byte) As Boolean
        Dim CRCcode As UInt16 'CRC code
        CRCcode = MODBUSReturnCRC(Response, Len - 2)
        If ((CRCcode And &HFFS) = Response(Len - 2)) AndAlso ((CRCcode >> 8) = Response(Len - 1)) Then
            If Adr <> Response(0) Then
                VerifyModbusResponse = False
                Exit Function
            End If
            If FC <> Response(1) Then
                VerifyModbusResponse = False
                Exit Function
            End If
            VerifyModbusResponse = True
        Else
            VerifyModbusResponse = False
        End If
    End Function

    'Send one 2048 bytes frame of program data: address, &H41, frame number, data, CRC
    'The gateway answers address, &H41, frame number, finish byte (1 = finished), CRC
    Public Function TransmitOneFrame(ByRef transmitBuf() As Byte, ByVal FrameNo As Byte, ByRef Program_Finished As Boolean) As Boolean
        ' Req holds 2053 bytes: three header bytes, the 2048-byte block copied from transmitBuf
        ' and two CRC bytes. transmitBuf must hold at least 2048 bytes, or Array.Copy throws.
        Dim Req(2052) As Byte
        Dim Response(5) As Byte
        Dim LenReceived As UInt16
        Dim Addr As Byte = Convert.ToByte(txtCurrentModbusAddr.Text)
        Dim Deadline As Date

        Req(0) = Addr
        Req(1) = &H41S
        Req(2) = FrameNo
        Array.Copy(transmitBuf, 0, Req, 3, 2048)
        ' The CRC covers the header and the data, bytes 0 to 2050.
        CheckSum = MODBUSReturnCRC(Req, 2051)
        Req(2051) = (CheckSum And &HFFS)
        Req(2052) = CheckSum >> 8

        SerialPort1.DiscardInBuffer()
        SerialPort1.DiscardOutBuffer()
        SerialPort1.Write(Req, 0, 2053)
        ' Waiting until the driver has sent every byte stops the reply window below from running
        ' while the 2053-byte frame is still going out.
        Do While SerialPort1.BytesToWrite > 0
            Threading.Thread.Sleep(10)
        Loop

        LenReceived = 0
        ' Polls for the reply every 5 ms until six bytes arrive or ReadTimeout milliseconds pass.
        ' ReadByte is called only when a byte is waiting, so no timeout exception is thrown.
        Deadline = Date.Now.AddMilliseconds(SerialPort1.ReadTimeout)
        Do While LenReceived < 6 AndAlso Date.Now < Deadline
            If SerialPort1.BytesToRead > 0 Then
                Response(LenReceived) = CByte(SerialPort1.ReadByte)
                LenReceived += 1
            Else
                Threading.Thread.Sleep(5)
            End If
        Loop

        ' Success needs a full six-byte reply with a valid CRC, this address, function &H41 and
        ' this frame number echoed back; only then is Program_Finished set. The progress value is
        ' 2048 for frame 0 and 8192 for frame 3, so the bar's maximum must cover every frame sent.
        If LenReceived = 6 AndAlso VerifyModbusResponse(Response, LenReceived, Addr, &H41S) AndAlso Response(2) = FrameNo Then
            Program_Finished = (Response(3) = 1)
            StatusProgress.Value = (FrameNo + 1) * 2048
            TransmitOneFrame = True
        Else
            TransmitOneFrame = False
        End If
    End Function
End Class
