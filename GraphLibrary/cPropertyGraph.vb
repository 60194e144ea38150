' Presents graph design settings (background, scale, distance, center and gravitation) as
' labelled, categorized properties for a property grid. Each getter and setter goes straight to
' base.graph instead of keeping its own copy. An edit therefore takes effect on that shared graph
' at once, and the next read returns the stored value.
Imports System.ComponentModel

Public Class cPropertyGraph
    Private g As Graph

    Friend Sub New(ByVal obj As Graph)
        g = obj
    End Sub

    ''' <summary>
    ''' DisplayName, Category and Description control how this property is labelled, grouped and
    ''' explained in a property grid.
    ''' </summary>
    <DisplayName("Background")> _
    <Category("Design"), Description("The background color")> _
    Public Property color As Color
        Get
            Return base.graph.background
        End Get
        Set(ByVal val As Color)
            base.graph.background = val
        End Set
    End Property

    <DisplayName("Scale")> _
        <Category("Design"), Description("The scale")> _
        Public Property scale As Single
        Get
            Return base.graph.scale
        End Get
        Set(ByVal val As Single)
            ' Values above 1 are capped, so setting 1.5 stores 1. Setting 0.5, zero or a negative
            ' value stores it unchanged.
            base.graph.scale = If(val > 1, 1, val)
        End Set
    End Property

    <DisplayName("Distance")> _
        <Category("Design"), Description("The distance")> _
        Public Property distance As Integer
        Get
            Return base.graph.distance
        End Get
        Set(ByVal val As Integer)
            base.graph.distance = val
        End Set
    End Property

    <DisplayName("Center")> _
        <Category("Design"), Description("The center")> _
        Public Property center As Point
        Get
            Return base.graph.center
        End Get
        Set(ByVal val As Point)
            base.graph.center = val
        End Set
    End Property

    <DisplayName("Gravitation")> _
        <Category("Design"), Description("The gravitation type")> _
        Public Property gravitation As Graph.gravitationType
        Get
            Return base.graph.gravit
        End Get
        Set(ByVal val As Graph.gravitationType)
            base.graph.gravit = val
        End Set
    End Property


End Class
