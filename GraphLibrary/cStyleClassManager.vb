Public Class cStyleClassManager

    'classes stack, and default class
    Private classes As Dictionary(Of String, cStyle)

    '-------
    'Ctor
    '-------
    ''' <summary>
    ''' ctor, create empty classes dictionary and create default class
    ''' </summary>
    ''' <param name="xml"></param>
    ''' <remarks></remarks>
    Sub New(ByVal xml As XElement)
        classes = New Dictionary(Of String, cStyle)

        'create default class
        classes.Add("default", New cStyle("width:2; color:white; background:red; dashstyle:solid; font: Arial/8; size:10; label:true; byname:false; labelcolor:OrangeRed; labelbackground:DimGray; labelopacity:75", Nothing, tType.node))
        classes.Add("default:node", New cStyle("width:2; color:WhiteSmoke; background:YellowGreen", "default", tType.node))
        classes.Add("default:edge", New cStyle("width:2; color:blue; dashstyle:solid", "default", tType.node))

        'create the classes
        For Each i In xml.<classes>.Elements
            ' An id read from XML that already exists replaces the built-in entry, so saved
            ' overrides of "default" or "default:node" take effect.
            If (classes.ContainsKey(i.@id)) Then
                classes(i.@id) = New cStyle(i.@style, i.@<class>, tType.node)
            Else
                classes.Add(i.@id, New cStyle(i.@style, i.@<class>, tType.node))
            End If
        Next

        'and test if no any endless walk
        runClassCycleTest()
    End Sub


    Friend Sub createNewStyle(ByVal id As String)
        'test if any class have this id
        If (classes.ContainsKey(id)) Then Throw New Exception("This class name already exist.")

        ' The new style goes in under a temporary key first, so the requested id must pass the
        ' format check in renameClassId.
        Dim tempId As String = "newclass" & Rnd() * 1000

        classes.Add(tempId, New cStyle("", Nothing, tType.node))

        'a refused id removes the temporary class again
        Try
            renameClassId(tempId, id)
        Catch
            classes.Remove(tempId)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' do test if there is inherience cycle (a->b => b->a)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub runClassCycleTest()
        For Each i In classes
            styleClassWalking(i.Value)
        Next
    End Sub

    ''' <summary>
    ''' recursive function for walking in class inherience
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub styleClassWalking(ByVal styleClass As cStyle)
        ' The list is Static, so it is shared by every call and every instance. It is cleared only
        ' when a walk reaches a class whose parent is "default".
        Static classList As New List(Of String)

        'test if this list contains this class
        If (classList.Contains(styleClass.className)) Then Throw New Exception("Cycle in class structure was detected")

        ' Every inheritance chain must end at "default". A chain that comes back to a name already
        ' in the list is a cycle.
        If (styleClass.className = "default") Then
            classList.Clear()
            Exit Sub
        End If

        classList.Add(styleClass.className)
        ' Each step follows the parent name to that class's entry. A parent name with no entry in
        ' classes makes Item throw.
        styleClassWalking(classes.Item(styleClass.className))
    End Sub

    Public Enum tType
        node
        edge
    End Enum

    Default Public ReadOnly Property style(ByVal classId As String, Optional ByVal type As tType = tType.node) As cStyle
        Get
            ' An empty or unknown id falls back to the default style for the given type.
            If (classId <> "" AndAlso classes.ContainsKey(classId)) Then Return classes(classId)

            If (type = tType.node) Then
                Return classes("default:node")
            Else
                Return classes("default:edge")
            End If
        End Get
    End Property

    Public ReadOnly Property getClassesNames() As List(Of String())
        Get
            Dim result As New List(Of String())
            For Each i In classes
                If (i.Key <> "default") Then result.Add({i.Key, i.Value.className})
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property getClass(ByVal id As String) As cStyle
        Get
            Return classes.Item(id)
        End Get
    End Property

    ''' <summary>
    ''' Rename this class to new Class id
    ''' </summary>
    ''' <param name="classId"></param>
    ''' <param name="newClassId"></param>
    ''' <returns>Return true if rename request was come from dialog (from style window - change only class name before dialog open)</returns>
    ''' <remarks></remarks>
    Friend Function renameClassId(ByVal classId As String, ByVal newClassId As String) As Boolean
        ' The pattern has no ":", so user ids can never clash with "default:node" or
        ' "default:edge".
        If (Not System.Text.RegularExpressions.Regex.IsMatch(newClassId, "^[a-zA-Z0-9]+$")) Then Throw New Exception("Invalid class id, please use only [a-zA-Z0-9].")

        'if the old and new class id is same, then there is not change name
        '   can be this call from DIALOG, which only change name
        If (classId = newClassId) Then Return True

        'else add to classes this new element
        classes.Add(newClassId, classes(classId))

        classes.Remove(classId)

        'child classes, nodes and edges of this class follow it to the new id
        For Each c In classes.Values
            If (c.className = classId) Then c.className = newClassId
        Next
        base.graph.styleClassRename(classId, newClassId)
    End Function

    Function getClassesAsXml() As XElement
        Dim result As XElement = <classes/>
        result.Add("")

        For Each c In classes
            'unchanged default class don't need save
            If ((c.Key = "default" OrElse c.Key = "default:node" OrElse c.Key = "default:edge") AndAlso c.Value.isDefault) Then Continue For

            Dim temp As XElement = <class id=<%= c.Key %>/>

            'default class don't have class
            If (c.Key <> "default") Then temp.SetAttributeValue("class", c.Value.className)

            'set all style
            If (c.Value.all <> "") Then temp.SetAttributeValue("style", c.Value.all)

            result.Add(temp)
        Next

        ' Returns Nothing when there is nothing to save.
        Return If(result.Elements.Count = 0, Nothing, result)
    End Function

End Class
