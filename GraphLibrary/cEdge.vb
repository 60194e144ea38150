''' <summary>
''' Holds an edge's one-character type flag and its drawing style.
''' </summary>
Friend Class cEdge
    ' flags
    Public type As Char
    Public style As cStyle
End Class
