' Holds the state of a configuration window: the designer's controls for serial and CAN settings,
' two editable grids of inputs and outputs, and file and programming buttons, plus six DataTables
' and a set of fixed-size arrays for identifiers, PGN entries and registers. The six tables are
' one input and one output table for each of J1939, CAN_11 and CAN_29, and they are created with
' the form, empty and without columns. The constructor builds the controls before any other code
' uses them. Dispose releases the designer's component container and then the base form. The
' arrays are allocated at full size up front, and most of them sit beside a separate count field.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared WithEvents, so handler methods can attach to it through a Handles
    ''' clause and stay attached when the field is given a new control.
    ''' </summary>
    Friend WithEvents txtFunction As System.Windows.Forms.TextBox
    Friend WithEvents btnDefault As System.Windows.Forms.Button
    Friend WithEvents btnProgram As System.Windows.Forms.Button
    Friend WithEvents chkEnableAddressClaim As System.Windows.Forms.CheckBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents dgvOutputTable As System.Windows.Forms.DataGridView
    Friend WithEvents dgvInputTable As System.Windows.Forms.DataGridView
    Friend WithEvents btnDefault2 As System.Windows.Forms.Button
    Friend WithEvents btnProgram2 As System.Windows.Forms.Button
    Friend WithEvents btnOutputRemove As System.Windows.Forms.Button
    Friend WithEvents btnInputRemove As System.Windows.Forms.Button
    Friend WithEvents btnOutputInsert As System.Windows.Forms.Button
    Friend WithEvents btnInputInsert As System.Windows.Forms.Button
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cmbCANEndian As System.Windows.Forms.ComboBox
    Friend WithEvents btnSortOutput As System.Windows.Forms.Button
    Friend WithEvents btnSortInput As System.Windows.Forms.Button
    Friend WithEvents btnDeHighLight As System.Windows.Forms.Button
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveASToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbRS485NewBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents cmbNewStopbits As System.Windows.Forms.ComboBox
    Friend WithEvents cmbNewParityComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents cmbNewModbusMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoRS232 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRS422 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRS485 As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' These tables are created during field initialisation, before the constructor body runs, so
    ''' they already exist, empty, when InitializeComponent and any later code reach them.
    ''' </summary>
    Private inputData_J1939 As New DataTable
    Private outputData_J1939 As New DataTable
    Private inputData_CAN_11 As New DataTable
    Private outputData_CAN_11 As New DataTable
    Private inputData_CAN_29 As New DataTable
    Private outputData_CAN_29 As New DataTable
    ''' <summary>
    ''' Set at the end of Load; from then on a change of CAN mode sorts the grids it shows.
    ''' </summary>
    Private LoadDone As Boolean = False
#Region " File save and load"
    ''' <summary>
    ''' The .cfg file last opened or saved as; until there is one, Save asks for a name.
    ''' </summary>
    Dim FileName As String

    ''' <summary>
    ''' The window's settings as they are saved and programmed; Load makes it.
    ''' </summary>
    Dim CommuParam As ParameterCOM = Nothing



    ''' <summary>
    ''' In Visual Basic the number in Dim X(256) is the upper bound, so these arrays hold indices 0
    ''' through 256, which is 257 entries, and the 2048 ones hold 2049; each array keeps that full
    ''' length whatever its count field holds.
    ''' </summary>
    Dim Count_PF_inputs As Byte
    Dim PF_inputs(256) As Byte
    Dim Count_PS_inputs As Byte
    Dim PS_inputs(256) As Byte
    ''' <summary>
    ''' Both the count and the entries are UInt16 here, so values up to 65535 fit, unlike the Byte
    ''' lists above that stop at 255.
    ''' </summary>
    Dim Count_CANIDH13_inputs As UInt16
    Dim CANIDH13_inputs(2048) As UInt16

    Dim Count_PF_outputs As Byte
    Dim PF_outputs(256) As Byte
    Dim Count_PS_outputs As Byte
    Dim PS_outputs(256) As Byte
    Dim Count_CANIDH13_outputs As UInt16
    Dim CANIDH13_outputs(2048) As UInt16


    Dim Config_BaudRate_Parity As Byte
    Dim Config_Mode As Byte

    ''' <summary>
    ''' Input PGN entries have indices 0 to 2048 and output entries 0 to 1024;
    ''' PGNInfo_input_index_fromTick and PGNInfo_output_index_fromTick below use the same two sizes,
    ''' and SourceAddr_inputs matches the input size.
    ''' </summary>
    Dim PGNInfo_inputs(2048) As PGNInfo_type
    Dim PGNInfo_outputs(1024) As PGNInfo_type

    Dim First_Modbus_HoldingRegisterAddr As UInt16
    Dim OutputRegister(2048) As OutputRegister_type

    Dim First_Modbus_InputRegisterAddr As UInt16
    Dim InputRegister(2048) As InputRegister_type


    ''' <summary>
    ''' These four counts are Short, signed 16-bit, unlike the Byte and UInt16 counts kept for the
    ''' PF, PS and CANIDH13 lists.
    ''' </summary>
    Dim Count_PGNInfo_inputs As Short
    Dim Count_PGNInfo_outputs As Short
    Dim Count_OutputRegister As Short
    Dim Count_InputRegister As Short
    Dim CheckSum As UInt16

    ''' <summary>
    ''' The reverse tables: for each value, its position in the list of that value's kind, or -1
    ''' when the list does not hold it.
    ''' </summary>
    Dim Invert_PF_inputs(256) As Short
    ''' <summary>
    ''' Short is used because it is signed, so it can hold the -1 marker as well as any position in
    ''' the 257-slot PF and PS lists; both inputs and outputs have PF and PS reverse tables.
    ''' </summary>
    Dim Invert_PS_inputs(256) As Short

    Dim Invert_PF_outputs(256) As Short
    Dim Invert_PS_outputs(256) As Short

    ''' <summary>
    ''' Sized 0 to 2048 to match CANIDH13_inputs; only the input side has a reverse table for
    ''' CANIDH13.
    ''' </summary>
    Dim Invert_CANIDH13_inputs(2048) As Short

    Dim PGNInfo_input_index_fromTick(2048) As UInt16
    Dim PGNInfo_output_index_fromTick(1024) As UInt16

    Dim SourceAddr_inputs(2048) As Byte
    ''' <summary>
    ''' A 256-entry byte table, sixteen rows of sixteen, so any byte value 0 to 255 indexes it
    ''' directly; it is filled once by its initializer when the form is constructed.
    ''' </summary>
    Dim CRCTableHi() As Byte = {&H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                     &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40}

    ''' <summary>
    ''' Same 256-entry shape as CRCTableHi, so one byte value indexes both tables at the same
    ''' position.
    ''' </summary>
    Dim CRCTableLo() As Byte = {&H0, &HC0, &HC1, &H1, &HC3, &H3, &H2, &HC2, &HC6, &H6, &H7, &HC7, &H5, &HC5, &HC4, &H4, _
                                     &HCC, &HC, &HD, &HCD, &HF, &HCF, &HCE, &HE, &HA, &HCA, &HCB, &HB, &HC9, &H9, &H8, &HC8, _
                                     &HD8, &H18, &H19, &HD9, &H1B, &HDB, &HDA, &H1A, &H1E, &HDE, &HDF, &H1F, &HDD, &H1D, &H1C, &HDC, _
                                     &H14, &HD4, &HD5, &H15, &HD7, &H17, &H16, &HD6, &HD2, &H12, &H13, &HD3, &H11, &HD1, &HD0, &H10, _
                                     &HF0, &H30, &H31, &HF1, &H33, &HF3, &HF2, &H32, &H36, &HF6, &HF7, &H37, &HF5, &H35, &H34, &HF4, _
                                     &H3C, &HFC, &HFD, &H3D, &HFF, &H3F, &H3E, &HFE, &HFA, &H3A, &H3B, &HFB, &H39, &HF9, &HF8, &H38, _
                                     &H28, &HE8, &HE9, &H29, &HEB, &H2B, &H2A, &HEA, &HEE, &H2E, &H2F, &HEF, &H2D, &HED, &HEC, &H2C, _
                                     &HE4, &H24, &H25, &HE5, &H27, &HE7, &HE6, &H26, &H22, &HE2, &HE3, &H23, &HE1, &H21, &H20, &HE0, _
                                     &HA0, &H60, &H61, &HA1, &H63, &HA3, &HA2, &H62, &H66, &HA6, &HA7, &H67, &HA5, &H65, &H64, &HA4, _
                                     &H6C, &HAC, &HAD, &H6D, &HAF, &H6F, &H6E, &HAE, &HAA, &H6A, &H6B, &HAB, &H69, &HA9, &HA8, &H68, _
                                     &H78, &HB8, &HB9, &H79, &HBB, &H7B, &H7A, &HBA, &HBE, &H7E, &H7F, &HBF, &H7D, &HBD, &HBC, &H7C, _
                                     &HB4, &H74, &H75, &HB5, &H77, &HB7, &HB6, &H76, &H72, &HB2, &HB3, &H73, &HB1, &H71, &H70, &HB0, _
                                     &H50, &H90, &H91, &H51, &H93, &H53, &H52, &H92, &H96, &H56, &H57, &H97, &H55, &H95, &H94, &H54, _
                                     &H9C, &H5C, &H5D, &H9D, &H5F, &H9F, &H9E, &H5E, &H5A, &H9A, &H9B, &H5B, &H99, &H59, &H58, &H98, _
                                     &H88, &H48, &H49, &H89, &H4B, &H8B, &H8A, &H4A, &H4E, &H8E, &H8F, &H4F, &H8D, &H4D, &H4C, &H8C, _
                                     &H44, &H84, &H85, &H45, &H87, &H47, &H46, &H86, &H82, &H42, &H43, &H83, &H41, &H81, &H80, &H40}


#End Region

    ''' <summary>
    ''' InitializeComponent creates and places the WithEvents controls and hooks their handlers, so
    ''' any code that touches a control depends on it running first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Form dispose run even if disposing the component
        ' container throws, so the window handle and child controls are still released.
        Try
            ' components is Nothing when the designer added no container-owned components, and it
            ' is disposed only on an explicit Dispose call, not on a finalizer pass where
            ' disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
