' Stand-in for ADO (the COM library ADODB), which no registry serves: only the members that
' CRBiblioteca calls. A host program would get its fields from a recordset; here a caller makes them.
Namespace ADODB

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adNumeric = 131
        adVarChar = 200
    End Enum

    Public Interface Field
        ReadOnly Property Value As Object
        ReadOnly Property Type As DataTypeEnum
    End Interface

    Public Class InternalField
        Implements Field

        Public Sub New(ByVal type As DataTypeEnum, ByVal value As Object)
            Me.Type = type
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Object Implements Field.Value
        Public ReadOnly Property Type As DataTypeEnum Implements Field.Type
    End Class

End Namespace
