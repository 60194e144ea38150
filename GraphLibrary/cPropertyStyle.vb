' Exposes a style class to a property grid; obj is replaced by a cFakeObj wrapper, and renaming
' goes through the style class manager.
Imports System.ComponentModel

Public Class cPropertyStyle
    Inherits cPropertyBase

    Private classId As String

    Friend Sub New(ByVal obj As cStyle, ByVal classId As String)
        MyBase.New(obj)
        Me.obj = New cFakeObj(obj)
        Me.classId = classId
    End Sub

    <DisplayName("Name")> _
    <Description("The name (a-zA-Z0-9)")> _
    Public Overrides Property name() As String
        Get
            Return classId
        End Get
        Set(ByVal val As String)
            ' Renaming runs before the field changes, so Me.name still gives the old id here.
            base.styleClassManager.renameClassId(Me.name, val)
            classId = val
        End Set
    End Property

End Class
