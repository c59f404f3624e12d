Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.ComponentModel

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Accepts "COM" in any letter case followed by one or more digits, with trailing spaces
    ''' allowed: "com12 " passes, but "COM" and "COMx" fail. Setting e.Cancel keeps the focus in the
    ''' box until the name matches.
    ''' </summary>
    Private Sub PortNameTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PortNameTextBox.Validating
        Dim rx As Regex = New Regex("^[Cc][Oo][Mm]\d+\s*$")

        If (Not rx.IsMatch(PortNameTextBox.Text)) Then
            MsgBox("You must type in ""COM1-999""")
            PortNameTextBox.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The regex allows an optional plus sign and one to nine digits, which always fits in Int32,
    ''' so the Convert.ToInt32 calls below cannot overflow. The limit depends on
    ''' cmbCurrentModbusMode. Index 0 allows 1 to 247 and index 1 allows 1 to 255, the same split
    ''' that btnScanModbusID_Click uses when it sets the mode.
    ''' </summary>
    Private Sub txtCurrentModbusAddr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCurrentModbusAddr.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtCurrentModbusAddr.Text)) Then
            MsgBox("You must type positive integer")
            txtCurrentModbusAddr.SelectAll()
            e.Cancel = True
            Exit Sub
        Else
            ' Through the OrElse, zero fails here for every mode. The second check therefore only
            ' adds the 255 ceiling for index 1, and for any other index only zero is refused.
            If (cmbCurrentModbusMode.SelectedIndex = 0 AndAlso Convert.ToInt32(txtCurrentModbusAddr.Text) > 247) OrElse (Convert.ToInt32(txtCurrentModbusAddr.Text) = 0) Then
                MsgBox("Slave address range: 1 to 247")
                txtCurrentModbusAddr.SelectAll()
                e.Cancel = True
                Exit Sub
            End If
            If (cmbCurrentModbusMode.SelectedIndex = 1 AndAlso Convert.ToInt32(txtCurrentModbusAddr.Text) > 255) OrElse (Convert.ToInt32(txtCurrentModbusAddr.Text) = 0) Then
                MsgBox("Slave address range: 1 to 255")
                txtCurrentModbusAddr.SelectAll()
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes the same checks as for the current address, but the ceiling follows cmbNewModbusMode
    ''' rather than the current mode.
    ''' </summary>
    Private Sub txtNewModbusAddr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNewModbusAddr.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtNewModbusAddr.Text)) Then
            MsgBox("You must type positive integer")
            txtNewModbusAddr.SelectAll()
            e.Cancel = True
            Exit Sub
        Else
            If (cmbNewModbusMode.SelectedIndex = 0 AndAlso Convert.ToInt32(txtNewModbusAddr.Text) > 247) OrElse (Convert.ToInt32(txtNewModbusAddr.Text) = 0) Then
                MsgBox("Slave address range: 1 to 247")
                txtNewModbusAddr.SelectAll()
                e.Cancel = True
                Exit Sub
            End If
            If (cmbNewModbusMode.SelectedIndex = 1 AndAlso Convert.ToInt32(txtNewModbusAddr.Text) > 255) OrElse (Convert.ToInt32(txtNewModbusAddr.Text) = 0) Then
                MsgBox("Slave address range: 1 to 255")
                txtNewModbusAddr.SelectAll()
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts any value from 0 to 253. Unlike the Modbus address, zero is allowed here.
    ''' </summary>
    Private Sub txtJ1939Address_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtJ1939Address.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtJ1939Address.Text)) Then
            MsgBox("You must type decimal integer")
            txtJ1939Address.SelectAll()
            e.Cancel = True
            Exit Sub
        End If

        If (Convert.ToInt32(txtJ1939Address.Text) > 253) Then
            MsgBox("J1939 address range: 0 to 253")
            txtJ1939Address.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs only after txtName_Validating has accepted one or two hex digits, so the parse cannot
    ''' fail and Value is at most &amp;HFF. Bit 7 sets the arbitrary-address check box, bits 4-6
    ''' pick the industry group, and bits 0-3 pick the vehicle system instance: &amp;HA5 gives
    ''' checked, group 2 and instance 5. Setting these controls fires their change handlers, which
    ''' write the same bits back into txtName8.
    ''' </summary>
    Private Sub txtName8_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName8.Validated
        Dim Value As UInt16

        Value = Convert.ToUInt16(txtName8.Text, 16)
        If (Value And &H80) = &H80 Then
            chkArbitraryAddrCapable.Checked = True
        Else
            chkArbitraryAddrCapable.Checked = False
        End If
        cmbIndustryGroup.SelectedIndex = ((Value >> 4) And 7US)
        cmbVehicleSystemInstance.SelectedIndex = (Value And &HFUS)
    End Sub

    ''' <summary>
    ''' Bit 0 is shown in no control; txtVehicleSystem_Validated keeps it when it rebuilds the byte.
    ''' The vehicle system is the upper seven bits, so &amp;H1F gives 15.
    ''' </summary>
    Private Sub txtName7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName7.Validated
        Dim Value As UInt16
        Value = Convert.ToUInt16(txtName7.Text, 16)
        Value = (Value >> 1)
        txtVehicleSystem.Text = UCase(Convert.ToString(Value))

    End Sub

    ''' <summary>
    ''' The function is the whole byte shown in decimal, so &amp;HFF becomes 255.
    ''' </summary>
    Private Sub txtName6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName6.Validated
        Dim Value As UInt16
        Value = Convert.ToUInt16(txtName6.Text, 16)
        txtFunction.Text = UCase(Convert.ToString(Value))
    End Sub

    ''' <summary>
    ''' Bits 3-7 become the function instance and bits 0-2 the ECU instance, so &amp;H2B gives 5 and
    ''' 3.
    ''' </summary>
    Private Sub txtName5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName5.Validated
        Dim Value As UInt16
        Value = Convert.ToUInt16(txtName5.Text, 16)
        txtFunctionInstance.Text = UCase(Convert.ToString(Value >> 3))
        cmbECUInstance.SelectedIndex = (Value And 7US)
    End Sub

    ''' <summary>
    ''' The manufacturer code has 11 bits. This byte supplies bits 3-10, and the low three bits
    ''' already in txtMfgCode are kept: &amp;H12 with code 145 gives (&amp;H12 &lt;&lt; 3) Or 1 =
    ''' 145. txtMfgCode must already hold a decimal number, or the first parse throws.
    ''' </summary>
    Private Sub txtName4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName4.Validated
        Dim Value As UInt16
        Dim ValueSub As UInt16

        ValueSub = Convert.ToUInt16(txtMfgCode.Text)
        ValueSub = ValueSub And &H7US
        Value = Convert.ToUInt16(txtName4.Text, 16)
        Value = Value << 3
        Value = ValueSub Or Value
        txtMfgCode.Text = UCase(Convert.ToString(Value))
    End Sub

    ''' <summary>
    ''' This byte is shared. Bits 5-7 are the low three bits of the manufacturer code, and bits 0-4
    ''' are bits 16-20 of the 21-bit identity number. With &amp;H2A, the code's low bits become 1,
    ''' and identity bits 16-20 become 10, which is 655360 once the old bits 16 and up are cleared.
    ''' </summary>
    Private Sub txtName3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName3.Validated
        Dim Value As UInt16
        Dim ValueSub As UInt16

        Value = Convert.ToUInt16(txtName3.Text, 16)

        ValueSub = Convert.ToUInt16(txtMfgCode.Text)
        ' &HFF8 clears only bits 0-2, keeping bits 3-11 of the code that came from txtName4.
        ValueSub = ValueSub And &HFF8US
        ValueSub = ValueSub Or (Value >> 5)
        txtMfgCode.Text = Convert.ToString(ValueSub)

        Dim ValueSub32 As UInt32
        Dim Temp As UInt32
        ValueSub32 = Convert.ToUInt32(txtIdentity.Text)
        ValueSub32 = ValueSub32 And &HFFFFUL
        Temp = CUInt(Value And &H1F)
        Temp = Temp << 16
        ValueSub32 = ValueSub32 Or Temp
        txtIdentity.Text = Convert.ToString(ValueSub32)
    End Sub

    ''' <summary>
    ''' This byte holds identity bits 8-15. The mask &amp;H1F00FF keeps bits 0-7 and 16-20, so only
    ''' this byte's slot is replaced; &amp;H34 contributes 13312.
    ''' </summary>
    Private Sub txtName2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName2.Validated
        Dim Value As UInt32
        Dim ValueSub As UInt32

        Value = Convert.ToUInt32(txtIdentity.Text)
        ValueSub = (Value And &H1F00FFUL)

        Value = Convert.ToUInt16(txtName2.Text, 16)
        Value = Value << 8
        ValueSub = ValueSub Or Value
        txtIdentity.Text = Convert.ToString(ValueSub)
    End Sub

    ''' <summary>
    ''' This byte holds identity bits 0-7, and &amp;H1FFF00 keeps the other 13 bits.
    ''' </summary>
    Private Sub txtName1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName1.Validated
        Dim Value As UInt32
        Dim ValueSub As UInt32

        Value = Convert.ToUInt32(txtIdentity.Text)
        ValueSub = (Value And &H1FFF00UL)

        Value = Convert.ToUInt16(txtName1.Text, 16)
        ValueSub = ValueSub Or Value
        txtIdentity.Text = Convert.ToString(ValueSub)
    End Sub

    ''' <summary>
    ''' One handler serves all eight NAME bytes, so it reaches the box through the late-bound
    ''' sender. It allows one or two hex digits in either case with an optional plus sign, and no
    ''' trailing spaces. This keeps every value within one byte for the Validated handlers.
    ''' </summary>
    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName1.Validating, txtName2.Validating, txtName3.Validating, txtName4.Validating, _
                                                                                                     txtName5.Validating, txtName6.Validating, txtName7.Validating, txtName8.Validating
        Dim rx As Regex = New Regex("^\+?[0-9a-fA-F]{1,2}$")

        If (Not rx.IsMatch(sender.Text)) Then
            MsgBox("You must type HEX byte")
            sender.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Writes the function back as hex, so 255 becomes "FF". Validating has already limited it to
    ''' 0-255, so it fits in one NAME byte.
    ''' </summary>
    Private Sub txtFuction_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFunction.Validated
        Dim Value As UInt16

        Value = Convert.ToUInt16(txtFunction.Text)
        txtName6.Text = UCase(Convert.ToString(Value, 16))
    End Sub

    Private Sub txtFuction_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFunction.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtFunction.Text)) Then
            MsgBox("You must type 0 to 255 integer")
            txtFunction.SelectAll()
            e.Cancel = True
            Exit Sub
        End If

        If (Convert.ToInt32(txtFunction.Text) > 255) Then
            MsgBox("Function range: 0 to 255")
            txtFunction.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Keeps the ECU instance in bits 0-2 of txtName5 and puts the function instance in bits 3-7:
    ''' instance 5 with txtName5 = &amp;H03 gives 40 Or 3 = &amp;H2B.
    ''' </summary>
    Private Sub txtFunctionInstance_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFunctionInstance.Validated
        Dim Value As UInt16
        Dim ValueSub As UInt16

        Value = Convert.ToUInt16(txtName5.Text, 16)
        ValueSub = Value And 7US
        Value = Convert.ToUInt16(txtFunctionInstance.Text)
        Value = Value << 3
        Value = ValueSub Or Value
        txtName5.Text = UCase(Convert.ToString(Value, 16))
    End Sub

    ''' <summary>
    ''' 31 is the largest value that fits in the five bits above the ECU instance.
    ''' </summary>
    Private Sub txtFunctionInstance_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFunctionInstance.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtFunctionInstance.Text)) Then
            MsgBox("You must type 0 to 31 integer")
            txtFunctionInstance.SelectAll()
            e.Cancel = True
            Exit Sub
        End If

        If (Convert.ToInt32(txtFunctionInstance.Text) > 31) Then
            MsgBox("Function Instance range: 0 to 31")
            txtFunctionInstance.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Keeps bit 0 of txtName7 and places the vehicle system above it: 15 with bit 0 set gives
    ''' &amp;H1F.
    ''' </summary>
    Private Sub txtVehicleSystem_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVehicleSystem.Validated
        Dim Value As UInt16
        Dim ValueSub As UInt16

        Value = Convert.ToUInt16(txtName7.Text, 16)
        ValueSub = Value And 1US
        Value = Convert.ToUInt16(txtVehicleSystem.Text)
        Value = Value << 1
        Value = ValueSub Or Value
        txtName7.Text = UCase(Convert.ToString(Value, 16))
    End Sub

    ''' <summary>
    ''' 127 is the largest value that still fits in the byte after the one-bit shift.
    ''' </summary>
    Private Sub txtVehicleSystem_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVehicleSystem.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtVehicleSystem.Text)) Then
            MsgBox("You must type 0 to 127 integer")
            txtVehicleSystem.SelectAll()
            e.Cancel = True
            Exit Sub
        End If

        If (Convert.ToInt32(txtVehicleSystem.Text) > 127) Then
            MsgBox("Vehicle System range: 0 to 127")
            txtVehicleSystem.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Splits the 21-bit identity over three NAME bytes. Bits 16-20 go into the low five bits of
    ''' txtName3, while &amp;HE0 keeps its manufacturer-code bits; bits 8-15 go to txtName2 and bits
    ''' 0-7 to txtName1. 1193046 (&amp;H123456) gives txtName3 low bits &amp;H12, txtName2 "34" and
    ''' txtName1 "56". The Validating range keeps Name32 &gt;&gt; 16 at most &amp;H1F, so the
    ''' CUShort fits.
    ''' </summary>
    Private Sub txtIdentity_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentity.Validated
        Dim Name32 As UInt32
        Dim Name16 As UInt16
        Dim ValueSub As UInt16

        Name32 = Convert.ToUInt32(txtIdentity.Text)
        Name16 = Convert.ToUInt16(txtName3.Text, 16)
        'Update Name3
        ValueSub = Name16 And &HE0US
        Name16 = CUShort(ValueSub Or (Name32 >> 16))
        txtName3.Text = UCase(Convert.ToString(Name16, 16))
        'Update Name2
        txtName2.Text = UCase(Convert.ToString(Name32 >> 8 And &HFFL, 16))
        'Update Name1
        txtName1.Text = UCase(Convert.ToString(Name32 And &HFFL, 16))
    End Sub

    ''' <summary>
    ''' 2097151 is &amp;H1FFFFF, the largest 21-bit number, which the masks in the Name1-3 handlers
    ''' assume.
    ''' </summary>
    Private Sub txtIdentity_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtIdentity.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtIdentity.Text)) Then
            MsgBox("You must type 0 to 2097151 integer")
            txtIdentity.SelectAll()
            e.Cancel = True
            Exit Sub
        End If

        If (Convert.ToInt32(txtIdentity.Text) > 2097151) Then
            MsgBox("Identity Number range: 0 to 2097151")
            txtIdentity.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Does the reverse of the txtName4 and txtName3 handlers. The code shifted right by 3 becomes
    ''' txtName4, and its low three bits go to bits 5-7 of txtName3, whose low five identity bits
    ''' are kept. 145 gives txtName4 "12" and puts &amp;H20 into txtName3. Because Validating caps
    ''' the code at 2047, the shift by 5 stays within UInt16.
    ''' </summary>
    Private Sub txtMfgCode_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMfgCode.Validated
        Dim Name16 As UInt16
        Dim ValueSub As UInt16

        Name16 = Convert.ToUInt16(txtMfgCode.Text)
        txtName4.Text = UCase(Convert.ToString((Name16 >> 3), 16))

        ValueSub = Convert.ToUInt16(txtName3.Text, 16)
        ValueSub = ValueSub And &H1FUS
        Name16 = (Name16 << 5) And &HE0US
        Name16 = Name16 Or ValueSub
        txtName3.Text = UCase(Convert.ToString(Name16, 16))
    End Sub

    Private Sub txtMfgCode_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMfgCode.Validating
        Dim rx As Regex = New Regex("^\+?\d{1,9}\s*$")

        If (Not rx.IsMatch(txtMfgCode.Text)) Then
            MsgBox("You must type 0 to 2047 integer")
            txtMfgCode.SelectAll()
            e.Cancel = True
            Exit Sub
        End If

        If (Convert.ToInt32(txtMfgCode.Text) > 2047) Then
            MsgBox("Manufacture Code range: 0 to 2047")
            txtMfgCode.SelectAll()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sets or clears only bit 7 of txtName8. It also fires when txtName8_Validated or Param2Form
    ''' set the box, and then rewrites the byte with the bit it already has.
    ''' </summary>
    Private Sub chkArbitaryAddrCapable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkArbitraryAddrCapable.CheckedChanged
        Dim Name16 As UInt16

        Name16 = CUShort(Convert.ToInt16(txtName8.Text, 16))
        If chkArbitraryAddrCapable.Checked Then
            Name16 = Name16 Or &H80US
        Else
            Name16 = Name16 And &H7FUS
        End If
        txtName8.Text = UCase(Convert.ToString(Name16, 16))
    End Sub

    ''' <summary>
    ''' And binds tighter than Or, so bits 4-7 are kept and the index fills bits 0-3. The index must
    ''' be 0 to 15 to stay within those bits.
    ''' </summary>
    Private Sub cmbVehicleSystemInstance_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVehicleSystemInstance.SelectedIndexChanged
        Dim Name16 As UInt16

        Name16 = CUShort(Convert.ToInt16(txtName8.Text, 16))
        Name16 = CUShort(Name16 And &HF0US Or cmbVehicleSystemInstance.SelectedIndex)
        txtName8.Text = UCase(Convert.ToString(Name16, 16))
    End Sub

    ''' <summary>
    ''' The shift binds tightest, then And, then Or. &amp;H8F keeps bit 7 and the low nibble, and
    ''' the index lands in bits 4-6, where indexes 0 to 7 fit.
    ''' </summary>
    Private Sub cmbIndustryGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbIndustryGroup.SelectedIndexChanged
        Dim Name16 As UInt16

        Name16 = CUShort(Convert.ToInt16(txtName8.Text, 16))
        Name16 = CUShort(Name16 And &H8FUS Or cmbIndustryGroup.SelectedIndex << 4)
        txtName8.Text = UCase(Convert.ToString(Name16, 16))
    End Sub

    ''' <summary>
    ''' &amp;HF8 keeps the function instance in bits 3-7, and the ECU index fills bits 0-2.
    ''' </summary>
    Private Sub cmbECUInstance_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbECUInstance.SelectedIndexChanged
        Dim Name16 As UInt16

        Name16 = Convert.ToUInt16(txtName5.Text, 16)
        Name16 = Name16 And &HF8US
        Name16 = CUShort(Name16 Or cmbECUInstance.SelectedIndex)
        txtName5.Text = UCase(Convert.ToString(Name16, 16))
    End Sub

    ''' <summary>
    ''' Index 0 is J1939: the NAME and address controls are enabled, and the endian choice is fixed
    ''' at its first item. Any other index, including -1 with no selection, disables the J1939
    ''' controls. Index 1 shows the 11-bit tables and every other value the 29-bit ones. Only the
    ''' grids' DataSource changes, so each mode's rows are kept while another mode is shown.
    ''' </summary>
    Private Sub cmbCANMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCANMode.SelectedIndexChanged
        If cmbCANMode.SelectedIndex <> 0 Then
            cmbCANEndian.Enabled = True
            'close all J1939 control
            txtJ1939Address.Enabled = False
            chkEnableAddressClaim.Enabled = False
            txtName8.Enabled = False
            txtName7.Enabled = False
            txtName6.Enabled = False
            txtName5.Enabled = False
            txtName4.Enabled = False
            txtName3.Enabled = False
            txtName2.Enabled = False
            txtName1.Enabled = False
            txtFunction.Enabled = False
            txtFunctionInstance.Enabled = False
            txtVehicleSystem.Enabled = False
            cmbVehicleSystemInstance.Enabled = False
            txtIdentity.Enabled = False
            txtMfgCode.Enabled = False
            cmbECUInstance.Enabled = False
            cmbIndustryGroup.Enabled = False
            chkArbitraryAddrCapable.Enabled = False
            If (cmbCANMode.SelectedIndex = 1) Then
                dgvInputTable.DataSource = inputData_CAN_11
                dgvOutputTable.DataSource = outputData_CAN_11
            Else
                dgvInputTable.DataSource = inputData_CAN_29
                dgvOutputTable.DataSource = outputData_CAN_29
            End If

        Else
            cmbCANEndian.Enabled = False
            cmbCANEndian.SelectedIndex = 0
            txtJ1939Address.Enabled = True
            chkEnableAddressClaim.Enabled = True
            txtName8.Enabled = True
            txtName7.Enabled = True
            txtName6.Enabled = True
            txtName5.Enabled = True
            txtName4.Enabled = True
            txtName3.Enabled = True
            txtName2.Enabled = True
            txtName1.Enabled = True
            txtFunction.Enabled = True
            txtFunctionInstance.Enabled = True
            txtVehicleSystem.Enabled = True
            cmbVehicleSystemInstance.Enabled = True
            txtIdentity.Enabled = True
            txtMfgCode.Enabled = True
            cmbECUInstance.Enabled = True
            cmbIndustryGroup.Enabled = True
            chkArbitraryAddrCapable.Enabled = True

            dgvInputTable.DataSource = inputData_J1939
            dgvOutputTable.DataSource = outputData_J1939

        End If

        ' The ascending sort on column 0 puts rows in start-address order. OverlapModbusAddress
        ' needs that order, because it compares each row only with the next one.
        If (LoadDone) Then
            dgvInputTable.Sort(dgvInputTable.Columns(0), ListSortDirection.Ascending)
            dgvOutputTable.Sort(dgvOutputTable.Columns(0), ListSortDirection.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' Opens Default.cfg relative to the current working directory and reads it in the order the
    ''' save handlers write it. The two CAN input tables are read and discarded, and reading stops
    ''' after the J1939 output table. Only the J1939 tables take the default contents; the CAN
    ''' tables already in the form stay as they are.
    ''' </summary>
    Private Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click, btnDefault2.Click
        Using MyStream As FileStream = New FileStream("Default.cfg", FileMode.Open, FileAccess.Read)
            Dim myBinaryFormat As BinaryFormatter = New BinaryFormatter() With {.Binder = New CfgBinder}
            Dim DataTemp As DataTable

            CommuParam = CType(myBinaryFormat.Deserialize(MyStream), ParameterCOM)
            inputData_J1939 = DirectCast(myBinaryFormat.Deserialize(MyStream), DataTable)
            DataTemp = DirectCast(myBinaryFormat.Deserialize(MyStream), DataTable)
            DataTemp = DirectCast(myBinaryFormat.Deserialize(MyStream), DataTable)
            outputData_J1939 = DirectCast(myBinaryFormat.Deserialize(MyStream), DataTable)

            ' The port, serial parameters, current address and mode from the default file are
            ' replaced with what the form shows now, so those controls keep their values. The new
            ' baud rate, parity, stop bit, address and mode still come from the file.
            ' txtCurrentModbusAddr must hold a number for CInt.
            CommuParam.RS485Baudrate = cmbRS485BaudRate.SelectedIndex
            CommuParam.Parity = ParityComboBox.SelectedIndex
            CommuParam.StopBit = cmbStopbits.SelectedIndex
            CommuParam.CurrentAddr = CInt(txtCurrentModbusAddr.Text)
            CommuParam.ComPort = PortNameTextBox.Text
            CommuParam.RS485Mode = cmbCurrentModbusMode.SelectedIndex

            ' Pushes the merged settings and tables into the controls.
            Param2Form()
        End Using
    End Sub

    ''' <summary>
    ''' Linear search of the first count items, returning the index of the first match or -1. count
    ''' must not exceed the array length.
    ''' </summary>
    Private Function GetIndex_Byte(ByVal MyArray() As Byte, ByVal value As Byte, ByVal count As Integer) As Integer
        Dim i As Integer

        For i = 0 To count - 1
            If MyArray(i) = value Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Performs the same first-match search over UInt16 values.
    ''' </summary>
    Private Function GetIndex_Ushort(ByVal MyArray() As UInt16, ByVal value As UInt16, ByVal count As Integer) As Integer
        Dim i As Integer

        For i = 0 To count - 1
            If MyArray(i) = value Then
                Return i
            End If
        Next
        Return -1
    End Function

End Class
