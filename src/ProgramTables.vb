''' <summary>
''' One slot of the PGN / CAN ID tables that btnProgram_Click builds and sends to the gateway.
''' -1 in Length or PGNArray_index marks a slot that no row uses.
''' </summary>
Public Structure PGNInfo_type
    Public Length As Integer
    Public PGNArray_index As Integer
    Public PGNTick_index As Integer
    Public UpdateTick As Integer
End Structure

''' <summary>
''' One input register: where its data lies in the PGN data array (with the &amp;H4000 swap flag,
''' or -1 when unused) and which PGNInfo_inputs slot it belongs to.
''' </summary>
Public Structure InputRegister_type
    Public PGNArray_index As Integer
    Public PGNInfo_inputs_index As Integer
End Structure

''' <summary>
''' One holding register, as InputRegister_type, for the PGNInfo_outputs slots.
''' </summary>
Public Structure OutputRegister_type
    Public PGNArray_index As Integer
    Public PGNInfo_outputs_index As Integer
End Structure
