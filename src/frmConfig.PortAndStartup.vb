Imports System.IO
Imports System.IO.Ports
Imports System.Text

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "UIEvent"

    Private Sub btnScanAvailableCOM_Click(sender As Object, e As EventArgs) Handles btnScanAvailableCOM.Click

        Dim PortName As String
        Dim portnames As New StringBuilder
        SerialPort1.Parity = Parity.None
        SerialPort1.StopBits = StopBits.One
        SerialPort1.BaudRate = 9600
        SerialPort1.Handshake = Handshake.None

        StatusProgress.Value = 1
        StatusProgress.Visible = True
        For Count As Integer = 1 To 50
            StatusLabel1.Text = "System is scanning available Com port (1-50) Please wait..."
            ConnectBut.Enabled = False
            StatusProgress.Value = Count
            Application.DoEvents()
            SerialPort1.PortName = "COM" & Count

            Try
                SerialPort1.Open()
            Catch ex As Exception
                Continue For
            End Try

            If portnames.Length = 0 Then
                PortName = SerialPort1.PortName
            End If
            portnames.Append(SerialPort1.PortName)
            portnames.AppendLine()
            SerialPort1.Close()
        Next
        ConnectBut.Enabled = True
        StatusProgress.Visible = False

        StatusLabel1.Text = "COM Closed"
        If portnames.Length <> 0 Then
            MsgBox("Available COM Port:" & vbNewLine & portnames.ToString, MsgBoxStyle.Information, "Get Available COM ports")

            PortNameTextBox.Text = PortName
        Else
            MsgBox("No  any Available COM Port." & vbNewLine, MsgBoxStyle.Information, "Get Available COM ports")

        End If


    End Sub

    ''' <summary>
    ''' Disconnect button
    ''' </summary>
    Private Sub DisconnectBut_Click(sender As Object, e As EventArgs) Handles DisconnectBut.Click

        DisconnectBut.Enabled = False
        ConnectBut.Enabled = True
        btnScanAvailableCOM.Enabled = True
        btnScanModbusID.Enabled = False
        SerialPort1.Close()
        StatusLabel1.Text = "COM Closed"
        btnProgram.Enabled = False
        btnProgram2.Enabled = False
        PortNameTextBox.Enabled = True
        cmbRS485BaudRate.Enabled = True
        ParityComboBox.Enabled = True
        cmbStopbits.Enabled = True
    End Sub

    ''' <summary>
    ''' Connect button
    ''' </summary>
    Private Sub ConnectBut_Click(sender As Object, e As EventArgs) Handles ConnectBut.Click
        ConnectBut.Enabled = False
        btnScanAvailableCOM.Enabled = False
        DisconnectBut.Enabled = True
        'Open com port as parameter setting
        Select Case ParityComboBox.SelectedIndex
            Case 0
                SerialPort1.Parity = Parity.None
            Case 1
                SerialPort1.Parity = Parity.Odd
            Case 2
                SerialPort1.Parity = Parity.Even
        End Select

        Select Case (cmbStopbits.SelectedIndex)
            Case 0
                SerialPort1.StopBits = StopBits.One
            Case 1
                SerialPort1.StopBits = StopBits.Two
        End Select

        Select Case (cmbRS485BaudRate.SelectedIndex)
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
        SerialPort1.Handshake = Handshake.None

        SerialPort1.PortName = PortNameTextBox.Text
        Try
            SerialPort1.Open()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "COM Port")
            ConnectBut.Enabled = True
            btnScanAvailableCOM.Enabled = True
            DisconnectBut.Enabled = False
            btnScanModbusID.Enabled = False
            Return
        End Try
        btnScanModbusID.Enabled = True

        StatusLabel1.Text = "COM Open"
        btnProgram.Enabled = True
        btnProgram2.Enabled = True
        PortNameTextBox.Enabled = False
        cmbRS485BaudRate.Enabled = False
        ParityComboBox.Enabled = False
        cmbStopbits.Enabled = False
    End Sub

    Private Sub frmConfig_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The form's values are taken before the file is emptied, so that a value that does not
        ' convert leaves the last session as it was.
        Form2Param()
        Dim FS As New FileStream("Garneza_Cur.cfg", FileMode.Create, FileAccess.Write)
        Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        BF.Serialize(FS, CommuParam)
        BF.Serialize(FS, inputData_J1939)
        BF.Serialize(FS, inputData_CAN_11)
        BF.Serialize(FS, inputData_CAN_29)
        BF.Serialize(FS, outputData_J1939)
        BF.Serialize(FS, outputData_CAN_11)
        BF.Serialize(FS, outputData_CAN_29)

        FS.Close()

    End Sub

    Private Sub frmConfig_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
    End Sub

#End Region


    Private Sub frmConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim inputColumn As DataGridViewColumn
        Dim outputColumn As DataGridViewColumn

        cmbStopbits.SelectedIndex = 0
        cmbNewStopbits.SelectedIndex = 0
        ParityComboBox.SelectedIndex = 0
        cmbNewParityComboBox.SelectedIndex = 0
        cmbRS485BaudRate.SelectedIndex = 1
        cmbRS485NewBaudRate.SelectedIndex = 1
        cmbCurrentModbusMode.SelectedIndex = 0
        cmbNewModbusMode.SelectedIndex = 0
        cmbCANBaudrate.SelectedIndex = 3
        cmbCANMode.SelectedIndex = 0
        cmbVehicleSystemInstance.SelectedIndex = 0
        cmbECUInstance.SelectedIndex = 0
        cmbIndustryGroup.SelectedIndex = 0
        cmbCANEndian.SelectedIndex = 0

        With inputData_J1939
            .Columns.Add("Input Register Address", GetType(Integer))
            .Columns.Add("Data Length (byte)", GetType(Integer))
            .Columns.Add("PGN", GetType(Int32))
            .Columns.Add("Source Address", GetType(Integer))
            .Columns.Add("Update Rate (ms)", GetType(Integer))
            .Columns.Add("Data Position (1 is first one)", GetType(Integer))
            .Rows.Add(30023, 2, 59694, 45, 100, 1)
            .Rows.Add(30024, 2, 59696, 45, 100, 1)
        End With

        With inputData_CAN_11
            .Columns.Add("Input Register Address", GetType(Integer))
            .Columns.Add("Data Length (byte)", GetType(Integer))
            .Columns.Add("CAN ID 11", GetType(Integer))
            .Columns.Add("Update Rate (ms)", GetType(Integer))
            .Columns.Add("Data Position (1 is first one)", GetType(Integer))
            .Rows.Add(30013, 2, 346, 100, 1)
            .Rows.Add(30020, 2, 316, 100, 1)
        End With

        With inputData_CAN_29
            .Columns.Add("Input Register Address", GetType(Integer))
            .Columns.Add("Data Length (byte)", GetType(Integer))
            .Columns.Add("CAN ID 29", GetType(Integer))
            .Columns.Add("Update Rate (ms)", GetType(Integer))
            .Columns.Add("Data Position (1 is first one)", GetType(Integer))
            .Rows.Add(30011, 2, 1346, 100, 1)
            .Rows.Add(30018, 2, 3446, 100, 1)
        End With

        With outputData_J1939
            .Columns.Add("Holding Register Address", GetType(Integer))
            .Columns.Add("Data Length (byte)", GetType(Integer))
            .Columns.Add("PGN", GetType(Int32))
            .Columns.Add("Priority", GetType(Integer))
            .Columns.Add("Destination Address", GetType(Integer))
            .Columns.Add("Update Rate (ms)", GetType(Integer))
            .Columns.Add("Data Position (1 is first one)", GetType(Integer))

            .Rows.Add(40023, 2, 59694, 1, 45, 100, 1)
            .Rows.Add(40024, 2, 59696, 3, 45, 100, 1)
        End With


        With outputData_CAN_11
            .Columns.Add("Holding Register Address", GetType(Integer))
            .Columns.Add("Data Length (byte)", GetType(Integer))
            .Columns.Add("CAN ID 11", GetType(Integer))
            .Columns.Add("Update Rate (ms)", GetType(Integer))
            .Columns.Add("Data Position (1 is first one)", GetType(Integer))
            .Rows.Add(40023, 2, 234, 100, 1)
            .Rows.Add(40024, 2, 456, 100, 1)
        End With

        With outputData_CAN_29
            .Columns.Add("Holding Register Address", GetType(Integer))
            .Columns.Add("Data Length (byte)", GetType(Integer))
            .Columns.Add("CAN ID 29", GetType(Integer))
            .Columns.Add("Update Rate (ms)", GetType(Integer))
            .Columns.Add("Data Position (1 is first one)", GetType(Integer))
            .Rows.Add(40023, 2, 87234, 100, 1)
            .Rows.Add(40024, 2, 87456, 100, 1)
        End With

        'fill gridview, have to do this way


        dgvInputTable.DataSource = inputData_CAN_11
        dgvInputTable.DataSource = inputData_J1939
        dgvOutputTable.DataSource = outputData_CAN_11
        dgvOutputTable.DataSource = outputData_J1939

        'disable sorting with a click on header
        For Each inputColumn In dgvInputTable.Columns
            inputColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        For Each outputColumn In dgvOutputTable.Columns
            outputColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        'sort rows by the first column
        dgvInputTable.Sort(dgvInputTable.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        dgvOutputTable.Sort(dgvOutputTable.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        Try
            Using FS As New FileStream("Garneza_Cur.cfg", FileMode.Open, FileAccess.Read)
                Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter With {.Binder = New CfgBinder}

                CommuParam = BF.Deserialize(FS)

                inputData_J1939 = BF.Deserialize(FS)
                inputData_CAN_11 = BF.Deserialize(FS)

                inputData_CAN_29 = BF.Deserialize(FS)
                outputData_J1939 = BF.Deserialize(FS)
                outputData_CAN_11 = BF.Deserialize(FS)
                outputData_CAN_29 = BF.Deserialize(FS)

                Param2Form()
            End Using
        Catch ex As Exception
            ' No last session, or one that cannot be read: the window keeps the values set above.
            CommuParam = New ParameterCOM
            Form2Param()
            Param2Form()
        End Try

        LoadDone = True
    End Sub


End Class
