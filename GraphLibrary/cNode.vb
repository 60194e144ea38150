Friend Class cNode
    ' basic attributes
    Public id As String

    ' position attributes
    Public pos As Point
    ''' <summary>
    ''' These are floats while pos uses integer coordinates.
    ''' </summary>
    Public velocity As PointF
    Public netForce As PointF

    ' flags
    Public isLocked As Boolean ' for animation

    ' visible attributes
    Public title As String
    Public style As cStyle

End Class
