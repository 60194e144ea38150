''' <summary>
''' Wraps a cStyle so callers can reach it only through the read-only style property.
''' </summary>
Friend Class cFakeObj
    Private myStyle As cStyle

    Public Sub New(obj As cStyle)
        myStyle = obj
    End Sub

    Public ReadOnly Property style As cStyle
        Get
            Return myStyle
        End Get
    End Property
End Class
