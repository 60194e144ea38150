Imports System.ComponentModel

''' <summary>
''' Name, text, position and lock map to fields of the node, while the inherited label and design
''' settings go through its style.
''' </summary>
Public Class cPropertyNode
    Inherits cPropertyBase

    Friend Sub New(ByVal node As cNode)
        MyBase.New(node)
    End Sub

    ''' <summary>
    ''' The a-zA-Z0-9 rule in the description is not checked in this setter; any checking is left to
    ''' nodeRename.
    ''' </summary>
    <DisplayName("Name")> _
    <Description("The name (a-zA-Z0-9)")> _
    Public Overrides Property name() As String
        Get
            Return obj.id
        End Get
        Set(ByVal value As String)
            ' A rename goes through the graph instead of setting obj.id, and the getter shows
            ' obj.id afterwards.
            base.graph.nodeRename(obj.id, value)
        End Set
    End Property


    <Description("The text label")> _
    <DisplayName("Text")> _
        <Category("Label")> _
    Public Property text As String
        Get
            Return obj.title
        End Get
        Set(ByVal val As String)
            obj.title = val
        End Set
    End Property

    <DisplayName("Position")> _
    <Description("The position")> _
    <Category("Position")> _
    Public Property position As Point
        Get
            ' Point is a structure, so the grid gets a copy: changing only X or Y of that copy
            ' does not move the node, and the whole Point has to be assigned.
            Return obj.pos
        End Get
        Set(ByVal val As Point)
            obj.pos = val
        End Set
    End Property

    <DisplayName("Lock position")> _
    <Description("The lock")> _
    <Category("Position")> _
    Public Property lock As Boolean
        Get
            Return obj.isLocked
        End Get
        Set(ByVal val As Boolean)
            ' Only the flag is set here; what locking prevents depends on the code that reads
            ' isLocked.
            obj.isLocked = val
        End Set
    End Property

End Class
