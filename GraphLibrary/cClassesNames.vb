''' <summary>
''' Gives the ClassStyle property a drop-down of style class names; because the values are
''' exclusive, a PropertyGrid accepts only names from that list.
''' </summary>
Friend Class cClassesNames
    Inherits System.ComponentModel.StringConverter

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Dim classList As List(Of String) = New List(Of String)
        Dim s As String()

        ' Each entry from getClassesNames is a string array, and its first element is taken as the
        ' class name.
        For Each s In base.styleClassManager.getClassesNames
            classList.Add(s(0))
        Next

        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(classList)
    End Function
End Class
