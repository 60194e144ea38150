Imports System.ComponentModel

''' <summary>
''' Label and design settings shared by nodes and style classes. Every property reads and writes
''' obj.style, so an unset value shows the class value. Any edit stores an own value.
''' </summary>
Public MustInherit Class cPropertyBase
    Inherits cProperty

    ''' <summary>
    ''' The constructor is Friend, so only code in this library can create these wrappers; the
    ''' object given here is passed on to the cProperty constructor.
    ''' </summary>
    Friend Sub New(obj As Object)
        MyBase.New(obj)
    End Sub

    ''' <summary>
    ''' The name is the one setting without a style key: each subclass decides what it reads and
    ''' writes.
    ''' </summary>
    Public MustOverride Property name As String

    ''' <summary>
    ''' DisplayName and Category only set how a property grid labels and groups the value; the
    ''' string given to item() is the stored key, so renaming the property keeps existing data, but
    ''' changing a key string does not.
    ''' </summary>
    <DisplayName("TextByName")> _
    <Category("Label"), Description("The label text is name")> _
    Public Property labelTextByName As Boolean
        Get
            ' item returns the stored value untyped, and it is converted to Boolean only here, so
            ' a stored value of another type fails on read rather than when it was stored.
            Return obj.style.item("byname")
        End Get
        Set(ByVal val As Boolean)
            obj.style.item("byname") = val
        End Set
    End Property

    <DisplayName("Visible")> _
    <Category("Label"), Description("The visibility of label")> _
    Public Property label As Boolean
        Get
            Return obj.style.item("label")
        End Get
        Set(ByVal value As Boolean)
            obj.style.item("label") = value
        End Set
    End Property

    <DisplayName("Font")> _
    <Category("Label"), Description("The font of label")> _
    Public Property font As Font
        Get
            Return obj.style.item("font")
        End Get
        Set(ByVal value As Font)
            obj.style.item("font") = value
        End Set
    End Property


    <DisplayName("Color")> _
    <Category("Label"), Description("The color of label")> _
    Public Property labelColor As Color
        Get
            Return obj.style.item("labelcolor")
        End Get
        Set(ByVal val As Color)
            obj.style.item("labelcolor") = val
        End Set
    End Property

    ''' <summary>
    ''' This shares the DisplayName "Background" with the Design background below; the two differ
    ''' only by Category and by key ("labelbackground" against "background").
    ''' </summary>
    <DisplayName("Background")> _
        <Category("Label"), Description("The background of label")> _
        Public Property labelBackground As Color
        Get
            Return obj.style.item("labelbackground")
        End Get
        Set(ByVal val As Color)
            obj.style.item("labelbackground") = val
        End Set
    End Property

    <DisplayName("Opacity")> _
        <Category("Label"), Description("The opacity of background")> _
        Public Property labelOpacity As Integer
        Get
            ' The getter does no range check, so a value put into the style by other code comes
            ' back as it is.
            Return obj.style.item("labelopacity")
        End Get
        Set(ByVal val As Integer)
            ' Only 0 to 255 is stored. Outside that range the exception leaves the old value in
            ' place.
            If val >= 0 AndAlso val <= 255 Then
                obj.style.item("labelopacity") = val
            Else
                ' The message is the text a property grid shows when an edit is refused.
                Throw New Exception("Opacity value between 0 and 255")
            End If
        End Set
    End Property


    <DisplayName("Background")> _
        <Category("Design"), Description("The background color")> _
        Public Property background As Color
        Get
            Return obj.style.item("background")
        End Get
        Set(ByVal val As Color)
            obj.style.item("background") = val
        End Set
    End Property

    ''' <summary>
    ''' Unlike labelOpacity, size has no range check, so zero or negative values are stored as
    ''' given.
    ''' </summary>
    <DisplayName("Size")> _
      <Category("Design"), Description("The size")> _
      Public Property size As Integer
        Get
            Return obj.style.item("size")
        End Get
        Set(ByVal val As Integer)
            obj.style.item("size") = val
        End Set
    End Property

End Class
