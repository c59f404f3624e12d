''' <summary>
''' Lets BinaryFormatter read from a .cfg file only the types that the program writes into it:
''' ParameterCOM, DataTable and the Version that a DataTable carries. Any other type in the file
''' stops the read before an object of it is made.
''' </summary>
Public Class CfgBinder
    Inherits System.Runtime.Serialization.SerializationBinder

    Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        For Each allowed In {GetType(ParameterCOM), GetType(DataTable), GetType(Version)}
            If typeName = allowed.FullName Then Return allowed
        Next
        Throw New System.Runtime.Serialization.SerializationException("A configuration file holds no " & typeName)
    End Function
End Class
