' Exposes the style of a wrapped object to a PropertyGrid. Color, width and dash style read and
' write obj.style.item by string key through late binding, so obj must have a style member at run
' time. ClassStyle lists its names through cClassesNames.
Imports System.ComponentModel

Public MustInherit Class cProperty
    Friend obj As Object
    ''' <summary>
    ''' Because the class is MustInherit and this constructor is Friend, only derived classes in
    ''' this assembly can create one.
    ''' </summary>
    Friend Sub New(ByVal obj As Object)
        Me.obj = obj
    End Sub

    <DisplayName("Color"), Description("The color"), Category("Design")> Public Property color() As Color ' color propertyGrid
        Get
            Return obj.style.item("color")
        End Get
        Set(ByVal value As Color)
            obj.style.item("color") = value
        End Set
    End Property

    <Category("Design"), DisplayName("Width"), Description("The line width")> Public Property width() As Integer ' size propertyGrid
        Get
            Return obj.style.item("width")
        End Get
        Set(ByVal value As Integer)
            obj.style.item("width") = value
        End Set
    End Property

    <DisplayName("DashStyle"), Description("The DashStyle"), Category("Design")> Public Property dashStyle() As Drawing2D.DashStyle ' DashStyle propertyGrid
        Get
            Return obj.style.item("dashstyle")
        End Get
        Set(ByVal value As Drawing2D.DashStyle)
            obj.style.item("dashstyle") = value
        End Set
    End Property

    <TypeConverterAttribute(GetType(cClassesNames)), Browsable(True)> Public Property ClassStyle As String ' ClassStyle propertyGrid
        Get
            Return obj.style.className
        End Get
        Set(ByVal v As String)
            Dim oldValue As String = obj.style.className
            obj.style.className = v
            ' If the cycle test throws, the old class name is restored before the error is
            ' rethrown, so the style never keeps a rejected name; reset runs only after a passing
            ' test.
            Try
                base.styleClassManager.runClassCycleTest() 'may throw error
            Catch ex As Exception
                obj.style.className = oldValue
                Throw ex
            End Try
            obj.style.reset()
        End Set
    End Property
End Class
