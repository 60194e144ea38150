' Exposes an edge's connection type to a property grid as a browsable string, using
' cConnectionsType as its type converter and reading and writing obj.type directly.
Imports System.ComponentModel

Public Class cPropertyEdge
    Inherits cProperty

    Friend Sub New(ByVal obj As cEdge)
        MyBase.New(obj)
    End Sub

    <Browsable(True)> _
    <TypeConverter(GetType(cConnectionsType))> _
    Public Property ConnectionType As String
        Get
            Return obj.type
        End Get
        Set(ByVal val As String)
            obj.type = val
        End Set
    End Property
End Class
