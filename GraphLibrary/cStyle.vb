''' <summary>
''' Parses a "name:value; name:value" style string into typed values keyed by style name, and turns
''' them back into text through all. A lookup through item returns a locally set value if there is
''' one. Otherwise it falls back to the class manager's style for this object's classId and type. In
''' the text form, "/" stands for ";" inside a font value, because ";" separates entries.
''' </summary>
Public Class cStyle
    ''' <summary>
    ''' Holds only the entries set on this object; values inherited through the class manager are
    ''' not copied here.
    ''' </summary>
    Private style As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private classId As String
    Private type As cStyleClassManager.tType
    Private edited As Boolean = False
    ''' <summary>
    ''' For example, "width: 2; label: TRUE" stores width as the Integer 2 and label as True.
    ''' </summary>
    Public Sub New(ByVal value As String, Optional ByVal classId As String = Nothing, _
                   Optional ByVal type As cStyleClassManager.tType = cStyleClassManager.tType.node)
        Me.classId = classId
        Me.type = type

        If value <> "" Then
            ' Spaces around each name and value are trimmed; those inside a value, such as a font
            ' name, are kept.
            Dim Items As String() = value.Split(";"c)
            For Each Item As String In Items
                If Item.Trim <> "" Then
                    ' An entry that fails to parse is skipped, and later entries are still read.
                    ' Failures include a missing colon, a bad number or a duplicate name that Add
                    ' rejects, so the first occurrence of a name wins.
                    Try
                        ' Only the first two colon-separated parts are used, so anything after a
                        ' second colon is dropped.
                        Dim vals As String() = Array.ConvertAll(Item.Split(":"c), Function(part) part.Trim)
                        Select Case vals(0)
                            Case "color", "background", "labelcolor", "labelbackground"
                                style.Add(vals(0), ColorTranslator.FromHtml(vals(1)))
                            Case "width", "size", "labelopacity"
                                style.Add(vals(0), Convert.ToInt32(vals(1)))
                            Case "dashstyle"
                                Dim x As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(GetType(Drawing2D.DashStyle))
                                style.Add("dashstyle", x.ConvertFromString(vals(1)))
                            Case "font"
                                Dim x As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(GetType(Font))
                                ' Turns "/" back into ";", so "Arial/ 10pt" reaches the font
                                ' converter as "Arial; 10pt".
                                style.Add("font", x.ConvertFromString(vals(1).Replace("/", ";")))

                            Case "label", "byname"
                                ' Any text other than "true", in any letter case, gives False.
                                style.Add(vals(0), vals(1).ToLower = "true")

                            Case Else
                                MsgBox("Unsupported style name: '" & vals(0) & "'", MsgBoxStyle.Critical)
                        End Select
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reverses the constructor's parsing: colors go through ColorTranslator, and other types use
    ''' their TypeConverter. An unknown name throws.
    ''' </summary>
    Private Function getStyleValueAsString(ByVal styleName As String, ByVal value As Object) As Object
        Dim valueType As Type
        Select Case styleName
            Case "color", "background", "labelcolor", "labelbackground"
                Return ColorTranslator.ToHtml(value)
            Case "width", "size", "labelopacity"
                valueType = GetType(Integer)
            Case "dashstyle"
                valueType = GetType(Drawing2D.DashStyle)
            Case "font"
                valueType = GetType(Font)
            Case "label", "byname"
                valueType = GetType(Boolean)
            Case Else
                Throw New Exception("Unsupported style name: '" & styleName & "'")
        End Select

        Dim conv As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(valueType)
        ' Replacing ";" with "/" keeps the output readable by the constructor's splitting.
        Return conv.ConvertToString(value).Replace(";", "/")
    End Function

    Default Public Property item(ByVal name As String) As Object
        Get
            If style.ContainsKey(name) Then
                Return style.Item(name)
            Else
                ' Uses the raw classId, which may be Nothing, rather than className.
                Return base.styleClassManager.style(classId, type)(name)
            End If
        End Get
        Set(ByVal value As Object)
            style.Item(name) = value
            edited = True
        End Set
    End Property

    Public Property className As String
        Get
            ' In VB, Nothing also equals "", so a style with no class reports a default name that
            ' depends on its type.
            If classId = "" Then
                If type = cStyleClassManager.tType.node Then
                    Return "default:node"
                Else
                    Return "default:edge"
                End If
            End If
            Return classId
        End Get
        Set(value As String)
            classId = value
        End Set
    End Property

    Public ReadOnly Property isDefault As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Afterwards every lookup falls back to the class manager's style.
    ''' </summary>
    Public Sub reset()
        style.Clear()
    End Sub

    Public ReadOnly Property all As Object
        Get
            Dim ret As String = ""
            For Each entry As KeyValuePair(Of String, Object) In style
                ' Entries are joined with "; " in dictionary order, so width 2 then label True
                ' gives "width:2; label:True".
                ret &= If(ret = "", "", "; ") & entry.Key & ":" & getStyleValueAsString(entry.Key, entry.Value)
            Next
            Return ret
        End Get
    End Property
End Class
