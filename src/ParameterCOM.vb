''' <summary>
''' The communication settings of one configuration: the serial port and its current and new
''' settings, the CAN bus settings and the J1939 address and NAME bytes. BinaryFormatter writes it
''' first into every .cfg file, ahead of the six register tables.
''' </summary>
<Serializable()>
Public Class ParameterCOM
    Public ComPort As String
    Public RS485Baudrate As Integer
    Public RS485NewBaudrate As Integer
    Public StopBit As Integer
    Public NewStopBit As Integer
    Public Parity As Integer
    Public NewParity As Integer
    Public CurrentAddr As Integer
    Public NewAddr As Integer
    Public RS485Mode As Integer
    Public RS485NewMode As Integer
    Public PhysicalPortMode As Integer
    Public CANBaudrate As Integer
    Public CANMode As Integer
    Public CANDataEndian As Integer
    Public J1939Addr As Integer
    Public EnableJ1939AdrClaim As Boolean
    Public J1939Name1 As Integer
    Public J1939Name2 As Integer
    Public J1939Name3 As Integer
    Public J1939Name4 As Integer
    Public J1939Name5 As Integer
    Public J1939Name6 As Integer
    Public J1939Name7 As Integer
    Public J1939Name8 As Integer
End Class
