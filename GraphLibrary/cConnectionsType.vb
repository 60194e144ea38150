''' <summary>
''' Offers the four connection symbols as an exclusive drop-down, so the grid accepts no other
''' value.
''' </summary>
Friend Class cConnectionsType
    Inherits System.ComponentModel.StringConverter

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' In Visual Basic the bound 3 is the last index, so this array holds four slots, 0 through
        ' 3, one for each symbol.
        Dim connectionsType(3) As String
        connectionsType(0) = "-"
        connectionsType(1) = "<"
        connectionsType(2) = ">"
        connectionsType(3) = "="

        ' A new array is built on each call, and the drop-down lists the symbols in index order:
        ' "-", "<", ">", "=".
        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(connectionsType)
    End Function
End Class
