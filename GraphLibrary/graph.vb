' Keeps a graph as an array of nodes plus a dictionary of edges keyed by array indices, and lets
' the caller load it, lay it out, draw it and save it. load builds the nodes from the edge strings
' it reads, taking each node's position, lock, style and text from a matching node element when
' one exists, and then applies the settings. organize moves the nodes with a force-directed step,
' paint draws them with GDI+ offset by center, and getXML turns indices back into ids. nodesIndex
' maps each id to its array slot, and edge keys hold those slots, so anything that adds, removes
' or moves a node must keep both in step. isReady stays False until load finishes, and organize
' and paint do nothing before that.
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Partial Public Class Graph
    Public Enum gravitationType
        none = 0
        horizontal = 1
        vertical = 2
    End Enum
    ''' <summary>
    ''' An edge is one id of letters and digits, then exactly one connector out of - &gt; &lt; =,
    ''' then a second id. For example, "a&gt;b" gives groups "a", "&gt;" and "b", while "a-&gt;b"
    ''' and "a - b" do not match.
    ''' </summary>
    Const edgePattern As String = "^([0-9A-Za-z]+)([-><=])([0-9A-Za-z]+)$"
    ''' <summary>
    ''' paint reads these flags: axes draws dotted lines through center, and axesCenter draws a
    ''' small cross on it.
    ''' </summary>
    Public axes, axesCenter As Boolean
    Public smoothing As Boolean = False


    ''' <summary>
    ''' Size of each block the node array grows by while load is creating nodes.
    ''' </summary>
    Dim maxNodes As Integer = 1000
    ''' <summary>
    ''' Edges never hold ids, only these array indices, so renaming a node leaves every edge as it
    ''' is.
    ''' </summary>
    Dim nodesIndex As Dictionary(Of String, Integer) 'nodeid vs index in nodes[]
    Dim nodes As cNode()

    ''' <summary>
    ''' Keys look like "from-to" with array indices. Only one of "i-j" and "j-i" is ever stored, and
    ''' the connector char on cEdge is the only thing that records direction.
    ''' </summary>
    Dim edges As Dictionary(Of String, cEdge)

    ''' <summary>
    ''' Rest length of every edge spring in _organize, and also the base of the repulsion, which is
    ''' distance squared over the squared gap.
    ''' </summary>
    Friend distance As Integer = 120 'edge adhesive distance
    ''' <summary>
    ''' paint applies this only when it is below 1, and selNodeByPosition divides the pointer
    ''' position by it.
    ''' </summary>
    Friend scale As Single = 1.0
    ''' <summary>
    ''' Node positions are relative to this point: paint adds it to every coordinate before drawing.
    ''' </summary>
    Friend center As Point
    Friend background As Color = Color.Black
    Friend gravit As gravitationType
    ''' <summary>
    ''' Holds the document of the load in progress so _addNode can find node elements by id.
    ''' </summary>
    Dim loadedXmlData As XElement
    ''' <summary>
    ''' Sum of the speeds of unlocked nodes in the last layout step, returned by the velocity
    ''' property.
    ''' </summary>
    Dim statsVelocity As Single

    Dim isReady As Boolean = False

    ''' <summary>
    ''' Returned by the settings property, which _loadSettings writes through and getXML reads from.
    ''' </summary>
    Dim prop As cPropertyGraph

    ''' <summary>
    ''' The nodes array stays unassigned until load runs, so the members that walk it need a load
    ''' first.
    ''' </summary>
    Sub New()
        base.graph = Me
        nodesIndex = New Dictionary(Of String, Integer)
        edges = New Dictionary(Of String, cEdge)
        prop = New cPropertyGraph(Me)
        center.X = 300 'set initial value
        center.Y = 200
    End Sub

    ''' <summary>
    ''' Splits data on commas and keeps only the pieces that match edgePattern. For example,
    ''' "a-b,c&gt;d,x y," gives two edge elements, because "x y" has a space and the trailing empty
    ''' piece is not an edge.
    ''' </summary>
    Private Function getEdgesAsXml(ByVal data As String) As XElement
        Dim dataSplitted As String() = data.Split(","c)
        Dim regexMatch As Match

        Dim xmlRoot As XElement
        xmlRoot = <edges></edges>
        With xmlRoot
            For Each si As String In dataSplitted
                'validating the edge
                regexMatch = Regex.Match(si, edgePattern)
                If regexMatch.Success Then
                    .Add(<edge value=<%= si %>/>)
                End If
            Next
        End With
        Return xmlRoot
    End Function

    ''' <summary>
    ''' Joins the array into one string with cAP.arrayToString and then goes the same way as the
    ''' string overload.
    ''' </summary>
    Public Sub loadByStringAP(ByVal data() As String)
        loadByStringAP(cAP.arrayToString(data))
    End Sub
    ''' <summary>
    ''' Builds a whole graph document around the text from cAP.parse: three default classes, two
    ''' locked nodes at (200,0) and (-150,0), and settings with a white background, center 0,0,
    ''' distance 400 and scale 100, which is 1.0. Nodes are only created from edges, so the X and Y
    ''' nodes exist only if the parsed edges name "x" and "0".
    ''' </summary>
    Public Sub loadByStringAP(ByVal data As String)
        Dim dataParsed As String = cAP.parse(data)
        'create classes
        Dim xmlClasses As XElement
        xmlClasses = <classes>
                         <class id="default" style="width:1; color:white; background:red; dashstyle:solid; font: Arial/8; size:10; label:true; byname:false; labelcolor:OrangeRed; labelbackground:DimGray; labelopacity:100"/>
                         <class id="default:node" class="default" style="background:DodgerBlue; color:Black; width:2; labelcolor:Black"/>
                         <class id="default:edge" class="default" style="color:Black; width:2"/>
                     </classes>

        'create nodes
        Dim xmlNodes As XElement
        xmlNodes = <nodes>
                       <node id="x" style="background:red" lock="true" x="200" y="0">X</node>
                       <node id="0" style="background:red" lock="true" x="-150" y="0">Y</node>
                   </nodes>
        'create edges
        Dim xmlEdges As XElement

        ' The parsed text becomes the plain content of edges with no child elements, so load
        ' converts it with getEdgesAsXml.
        xmlEdges = <edges><%= dataParsed %></edges>

        'create settings
        Dim xmlSettings As XElement
        xmlSettings = <settings>
                          <setting name="background" value="White"/>
                          <setting name="center" x="0" y="0"/>
                          <setting name="distance" value="400"/>
                          <setting name="gravitation" value="none"/>
                          <setting name="scale" value="100"/>
                      </settings>

        'create graph
        Dim xmlGraph As XElement
        xmlGraph = <graph>
                       <%= xmlSettings %>
                       <%= xmlClasses %>
                       <%= xmlNodes %>
                       <%= xmlEdges %>
                   </graph>
        load(xmlGraph)
        ' If no edge used "0", nodeRename returns False and nothing changes. If a node "y" already
        ' exists, it throws.
        nodeRename("0", "y")
        'remove labels
        Dim labelTemp As cPropertyNode
        ' Every node except x and y has the text property of its cPropertyNode set to "AN".
        For Each sr As KeyValuePair(Of String, cPropertyNode) In getNodes()
            If sr.Key <> "y" AndAlso sr.Key <> "x" Then
                labelTemp = sr.Value
                labelTemp.text = "AN"
            End If
        Next
    End Sub
    ''' <summary>
    ''' The document carries edges only, so every node gets the default node style and a random
    ''' position, and the settings stay as they were.
    ''' </summary>
    Public Sub loadByString(ByVal data As String)
        Dim xdata As XElement
        xdata = <graph></graph>
        xdata.Add(getEdgesAsXml(data))

        load(xdata)
    End Sub
    ''' <summary>
    ''' With randomPositions False, a node that has no matching node element stays at (0,0).
    ''' </summary>
    Public Sub load(ByVal data As XElement, Optional ByVal randomPositions As Boolean = True)
        isReady = False 'reset

        loadedXmlData = data
        nodesIndex.Clear()
        edges.Clear()

        Dim counter As Integer = 0
        Dim nodePositions As New List(Of String)

        ' The array is sized for maxNodes slots while nodes are created, grows by maxNodes when they
        ' are full, and is trimmed to the real count after the edge loop.
        ReDim nodes(maxNodes - 1)

        ' This is true only when an edges element exists and has no child edges, so its text is
        ' treated as comma-separated edge strings. When no edges element exists, Value is Nothing,
        ' the TypeOf test fails and nothing is converted.
        If data.Elements("edges").Elements.Count = 0 AndAlso TypeOf data.Elements("edges").Value Is String Then
            'convert edges to xml format
            data.Element("edges").ReplaceAll(getEdgesAsXml(data.Elements("edges").Value).Elements)
        End If

        styleClassManager = New cStyleClassManager(data)

        Dim regexMatch As Match

        ' Seeds Rnd from the timer, so the random positions differ from one load to the next.
        Randomize()

        'load edges, percolate with nodes
        For Each xEdge As XElement In data.Elements("edges").Elements
            ' Edge elements whose value does not match edgePattern are skipped. Because nodes come
            ' only from edges, a node element that no edge names is never loaded.
            regexMatch = Regex.Match(xEdge.@value, edgePattern)
            If regexMatch.Success Then
                ' Both ends are checked in order, so a self-loop such as "a-a" creates its node
                ' once.
                For Each sNode As String In New List(Of String)({regexMatch.Groups(1).Value, regexMatch.Groups(3).Value})
                    If Not nodesIndex.ContainsKey(sNode) Then
                        ' With maxNodes 1000, reaching counter 1000 grows the array to 2000 slots
                        ' while keeping the nodes already made.
                        If counter > nodes.GetUpperBound(0) Then ReDim Preserve nodes(counter + maxNodes - 1)
                        _addNode(counter, nodePositions, sNode, randomPositions)
                        counter += 1
                    End If
                Next

                ' Both ends are already in nodesIndex here. A repeat of an edge in either
                ' direction is dropped by _addEdge, so the first one wins.
                _addEdge(nodesIndex(regexMatch.Groups(1).Value), nodesIndex(regexMatch.Groups(3).Value), regexMatch.Groups(2).Value, xEdge.@style, xEdge.@<class>)
            End If
        Next
        ' Trims the array to the nodes actually made. When no edge matched, counter is 0 and this
        ' leaves an empty array.
        ReDim Preserve nodes(counter - 1)

        ' Settings are applied after the nodes, so a center or scale in the data replaces the
        ' current values.
        _loadSettings(data)

        isReady = True
    End Sub
    ''' <summary>
    ''' Names that are not listed here are ignored, and a later setting with the same name
    ''' overwrites an earlier one. A value that is not a number makes the conversion throw.
    ''' </summary>
    Private Sub _loadSettings(ByVal data As XElement)
        Dim type As String
        For Each setting As XElement In data.Elements("settings").Elements
            type = setting.@name
            If type = "center" Then
                settings.center = New Point(CInt(setting.@x), CInt(setting.@y))
            ElseIf type = "background" Then
                settings.color = ColorTranslator.FromHtml(setting.@value)
            ElseIf type = "distance" Then
                settings.distance = Convert.ToInt32(setting.@value)
            ElseIf type = "gravitation" Then
                ' Any value other than "horizontal" or "vertical" gives none.
                settings.gravitation = If(setting.@value = "horizontal", gravitationType.horizontal, If(setting.@value = "vertical", gravitationType.vertical, gravitationType.none))
            ElseIf type = "scale" Then
                ' The value is a percentage: "150" becomes a scale of 1.5.
                settings.scale = Convert.ToSingle(CDbl(setting.@value) / 100.0)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the smallest number from 0 to the upper bound that is not already an id, or the node
    ''' count if all of them are taken. With ids "0", "1" and "a" the result is "2"; with "0", "1"
    ''' and "2" it is "3".
    ''' </summary>
    Private Function _getNewNodeId() As String
        Dim i As Integer
        Dim newIdBase As Integer = nodes.GetUpperBound(0)

        For i = 0 To newIdBase
            If Not Me.nodesIndex.ContainsKey(i.ToString()) Then
                'naslo sa nove id
                Return i.ToString()
            End If
        Next

        i = nodes.GetUpperBound(0) + 1
        Return i.ToString()
    End Function

    ''' <summary>
    ''' The edge type is the connector char, and the key keeps the from index first. If a key
    ''' already exists in either order, the new edge is dropped without any notice, so "a&gt;b"
    ''' followed by "b&gt;a" keeps only the first.
    ''' </summary>
    Private Sub _addEdge(ByVal nodeFrom As Integer, ByVal nodeTo As Integer, ByVal edgeType As Char, Optional ByVal style As String = "", Optional ByVal classId As String = "")
        Dim edge As New cEdge()
        With edge
            .type = edgeType
            .style = New cStyle(style, classId, cStyleClassManager.tType.edge)
        End With

        'add edge to graph
        If Not edges.ContainsKey(nodeFrom & "-" & nodeTo) AndAlso Not edges.ContainsKey(nodeTo & "-" & nodeFrom) Then
            'check for the reverse edges (because it is not directed now)
            edges.Add(nodeFrom & "-" & nodeTo, edge)
        End If
    End Sub

    ''' <summary>
    ''' Creates the node at nodes(index) and records its id. A node listed in loadedXmlData takes its
    ''' position, lock, class, style and text from there; another gets a random position not yet in
    ''' positions when randomPosition is set. The node's position is added to positions.
    ''' </summary>
    Private Sub _addNode(ByVal index As Integer, ByVal positions As List(Of String), ByVal id As String, ByVal randomPosition As Boolean)
        Dim node As New cNode()
        node.id = id
        ' When several node elements share an id, only the first is used.
        Dim xNode As XElement = loadedXmlData.Elements("nodes").Elements("node").FirstOrDefault(Function(n) n.@id = id)
        If xNode Is Nothing Then
            node.style = New cStyle("", Nothing, cStyleClassManager.tType.node)
            If randomPosition Then node.pos = _randomPosition(positions)
        Else
            node.pos = New Point(CInt(xNode.@x), CInt(xNode.@y))
            node.isLocked = xNode.@lock = "true"
            node.title = xNode.Value
            node.style = New cStyle(xNode.@style, xNode.@<class>, cStyleClassManager.tType.node)
        End If
        ' Positions are kept as "x-y" text. Negative values stay distinct, for example "-5--3", so
        ' _randomPosition can compare them.
        positions.Add(node.pos.X & "-" & node.pos.Y)
        nodes(index) = node
        ' Add throws on a duplicate id, which is why both callers check nodesIndex first.
        nodesIndex.Add(id, index)
    End Sub

    ''' <summary>
    ''' A random position around the origin that positions does not hold yet.
    ''' </summary>
    Private Function _randomPosition(ByVal positions As List(Of String)) As Point
        Dim position As Point
        Do
            ' CInt rounds, so X falls in -200..200 and Y in -150..150. The loop runs until it
            ' finds a position not already listed.
            position = New Point(CInt(Rnd() * 400) - 200, CInt(Rnd() * 300) - 150)
        Loop While positions.Contains(position.X & "-" & position.Y)
        Return position
    End Function

    ''' <summary>
    ''' Runs count layout steps in a row. Before load has finished it returns without moving
    ''' anything.
    ''' </summary>
    Public Sub organize(Optional ByVal count As Integer = 1)
        If Not isReady Then Exit Sub
        For i As Integer = 1 To count
            _organize()
        Next
    End Sub

    ''' <summary>
    ''' One step of the force-directed layout. Every pair of nodes repels, each edge pulls its ends
    ''' toward distance apart, and gravitation pulls toward its axis. Locked nodes stay in place.
    ''' statsVelocity is the step's total speed.
    ''' </summary>
    Private Sub _organize()
        ' Forces are summed afresh in every step; only velocity carries over from one step to the
        ' next.
        For Each nd As cNode In nodes
            nd.netForce = New PointF(0, 0)
        Next

        ' Each pair is visited once. With distance 120, nodes 120 apart push with force 1, and
        ' nodes 60 apart push with force 4. Locked nodes still push the others.
        For i As Integer = 0 To nodes.GetUpperBound(0)
            For j As Integer = i + 1 To nodes.GetUpperBound(0)
                _pushApart(nodes(i), nodes(j), CSng(distance) ^ 2 / _squaredDistance(nodes(i), nodes(j)))
            Next
        Next

        For Each ed As KeyValuePair(Of String, cEdge) In edges
            Dim ends As String() = ed.Key.Split("-"c)
            ' Self-loops add no force.
            If ends(0) <> ends(1) Then
                Dim n1 As cNode = nodes(CInt(ends(0))), n2 As cNode = nodes(CInt(ends(1)))
                ' The spring force is 0.1 times the difference between the rest length and the
                ' current length. With distance 120, a gap of 200 gives -8, which pulls the ends
                ' together, and a gap of 100 gives +2, which pushes them apart.
                _pushApart(n1, n2, 0.1F * (distance - CSng(Math.Sqrt(_squaredDistance(n1, n2)))))
            End If
        Next

        statsVelocity = 0
        For Each nd As cNode In nodes
            ' Horizontal gravitation pulls toward the line y = 0 by 5% of y, so y = 100 adds -5.
            ' Vertical gravitation does the same toward x = 0.
            If gravit = gravitationType.horizontal Then nd.netForce.Y -= 0.05F * nd.pos.Y
            If gravit = gravitationType.vertical Then nd.netForce.X -= 0.05F * nd.pos.X
            If nd.isLocked Then
                nd.velocity = New PointF(0, 0)
            Else
                ' The new force is added to the old velocity and the sum is halved, which damps
                ' the motion.
                nd.velocity = New PointF((nd.velocity.X + nd.netForce.X) * 0.5F, (nd.velocity.Y + nd.netForce.Y) * 0.5F)
                ' Positions are integers, so a velocity component under 0.5 leaves that coordinate
                ' unchanged this step. It still carries into the next velocity.
                nd.pos = New Point(CInt(nd.pos.X + nd.velocity.X), CInt(nd.pos.Y + nd.velocity.Y))
                statsVelocity += CSng(Math.Sqrt(nd.velocity.X ^ 2 + nd.velocity.Y ^ 2))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nodes on the same spot count as 1 apart, so that they still push apart.
    ''' </summary>
    Private Function _squaredDistance(ByVal n1 As cNode, ByVal n2 As cNode) As Single
        ' Positions are integers, so the floor of 1 only takes effect when two nodes are on the
        ' same spot. It keeps the repulsion from dividing by zero.
        Return Math.Max(1, CSng((n2.pos.X - n1.pos.X) ^ 2 + (n2.pos.Y - n1.pos.Y) ^ 2))
    End Function

    ''' <summary>
    ''' Adds force to both nodes along the line between them, away from each other; a negative force
    ''' pulls them together. Two nodes on the same spot are pushed in a random direction.
    ''' </summary>
    Private Sub _pushApart(ByVal n1 As cNode, ByVal n2 As cNode, ByVal force As Single)
        Dim dx, dy As Single
        ' Point equality compares X and Y, and on the same spot there is no line to follow.
        If n1.pos = n2.pos Then
            Dim angle As Double = 2 * Math.PI * Rnd()
            dx = CSng(Math.Cos(angle))
            dy = CSng(Math.Sin(angle))
        Else
            Dim length As Single = CSng(Math.Sqrt(_squaredDistance(n1, n2)))
            ' A unit vector pointing from n1 to n2.
            dx = (n2.pos.X - n1.pos.X) / length
            dy = (n2.pos.Y - n1.pos.Y) / length
        End If
        ' n1 moves against the vector and n2 along it, with equal size.
        n1.netForce = New PointF(n1.netForce.X - dx * force, n1.netForce.Y - dy * force)
        n2.netForce = New PointF(n2.netForce.X + dx * force, n2.netForce.Y + dy * force)
    End Sub

    ''' <summary>
    ''' Sets the nodes evenly on a circle of radius around the origin. Locked nodes keep their place.
    ''' </summary>
    Public Sub circleNodes(ByVal radius As Integer)
        For i As Integer = 0 To nodes.GetUpperBound(0)
            If Not nodes(i).isLocked Then
                ' The angle comes from the array index over the full node count, so locked nodes
                ' still keep their slot on the circle. With 4 nodes and radius 100, node 1 lands
                ' at (0,100).
                Dim angle As Double = 2 * Math.PI * i / nodes.Length
                nodes(i).pos = New Point(CInt(radius * Math.Cos(angle)), CInt(radius * Math.Sin(angle)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives every node that is not locked a new random position.
    ''' </summary>
    Public Sub randomizeNodes()
        Dim positions As New List(Of String)
        For Each nd As cNode In nodes
            ' Each new position avoids only the positions of nodes earlier in the array, locked
            ' ones included.
            If Not nd.isLocked Then nd.pos = _randomPosition(positions)
            positions.Add(nd.pos.X & "-" & nd.pos.Y)
        Next
    End Sub
    ''' <summary>
    ''' Fits a Paint event handler whose sender is a PictureBox or a Form. Any other sender shows a
    ''' message box, and drawing goes on after it.
    ''' </summary>
    Public Sub paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If Not isReady Then Exit Sub

        If smoothing Then
            e.Graphics.SmoothingMode = SmoothingMode.HighQuality
            e.Graphics.TextRenderingHint = [Text].TextRenderingHint.ClearTypeGridFit
            e.Graphics.CompositingQuality = CompositingQuality.HighQuality
        End If

        Dim n1, n2 As Integer

        Dim allowedWidth, allowedHeight As Integer
        If TypeOf sender Is PictureBox Then
            With DirectCast(sender, PictureBox)
                allowedWidth = .Width
                allowedHeight = .Height
            End With
        ElseIf TypeOf sender Is Form Then
            With DirectCast(sender, Form)
                allowedWidth = .Width
                allowedHeight = .Height
            End With
        Else
            MsgBox("Unsupported sender Object", MsgBoxStyle.Critical)
        End If


        ' Scales of 1 or more draw at 1:1. Everything after this is in unscaled units, which is
        ' why the axes divide the clip size by scale.
        If scale < 1 Then
            e.Graphics.ScaleTransform(scale, scale)
        End If

        'axes
        If axes Then
            Dim pen As New Pen(Color.DimGray)
            pen.DashStyle = DashStyle.Dot
            pen.DashPattern = {0.5, 10}
            ' One dash cycle is 0.5 + 10 = 10.5 units. Offsetting by center.Y modulo 10.5 keeps
            ' the dots fixed relative to the center when it moves.
            pen.DashOffset = (-Me.center.Y) Mod 10.5
            e.Graphics.DrawLine(pen, Me.center.X, 0, Me.center.X, e.ClipRectangle.Height / scale)
            e.Graphics.DrawLine(pen, 0, Me.center.Y, e.ClipRectangle.Width / scale, Me.center.Y)
            pen.Dispose()
        End If
        If axesCenter Then  'axes center
            e.Graphics.DrawLine(Pens.DimGray, Me.center.X - 10, Me.center.Y, Me.center.X + 10, Me.center.Y)
            e.Graphics.DrawLine(Pens.DimGray, Me.center.X, Me.center.Y - 10, Me.center.X, Me.center.Y + 10)
        End If

        Dim pn As New Pen(Color.Blue)
        ' The arrow head shrinks together with the scale transform.
        Dim myArrow As New AdjustableArrowCap(5 * scale, 10 * scale)
        For Each sr As KeyValuePair(Of String, cEdge) In edges
            Dim splitted() As String = sr.Key.Split("-"c)
            ' The key parts are index text, converted here to Integer.
            n1 = splitted(0)
            n2 = splitted(1)

            pn.Width = sr.Value.style("width")
            pn.Color = sr.Value.style("color")
            pn.DashStyle = sr.Value.style("dashstyle")

            ' A self-loop is drawn as an ellipse anchored at the node, with its size taken from
            ' the node's size style.
            If n1 = n2 Then
                'link to itself - style will be different
                pn.EndCap = LineCap.Flat
                pn.StartCap = LineCap.Flat
                e.Graphics.DrawEllipse(pn, center.X + nodes(n1).pos.X, center.Y + nodes(n1).pos.Y, -nodes(n1).style("size") * 4, nodes(n1).style("size") * 3)
            Else
                ' "<" puts the arrow at the from end of the key, ">" at the to end, "=" at both,
                ' and anything else at neither. The pen is reused for every edge, and each case
                ' sets both ends so that caps from the previous edge do not carry over.
                Select Case sr.Value.type
                    Case "<"
                        pn.CustomStartCap = myArrow
                        pn.EndCap = LineCap.Flat
                    Case ">"
                        pn.StartCap = LineCap.Flat
                        pn.CustomEndCap = myArrow
                    Case "="
                        pn.CustomStartCap = myArrow
                        pn.CustomEndCap = myArrow
                    Case Else
                        pn.EndCap = LineCap.Flat
                        pn.StartCap = LineCap.Flat
                End Select

                e.Graphics.DrawLine(pn, center.X + nodes(n1).pos.X, center.Y + nodes(n1).pos.Y, center.X + nodes(n2).pos.X, center.Y + nodes(n2).pos.Y)
            End If
        Next
        pn.Dispose()
        myArrow.Dispose()

        ' Nodes are drawn after all the edges so that they cover the line ends.
        For i As Integer = 0 To nodes.GetUpperBound(0)
            drawNode(e.Graphics, nodes(i))
        Next
    End Sub
    Private Sub drawNode(ByVal g As Graphics, ByVal node As cNode)
        ' size is a radius: the circle's bounding box starts size before the node's point and is 2
        ' × size wide.
        Dim size As Integer = node.style("size")
        'draw node
        Using brush As New SolidBrush(node.style("background"))
            g.FillEllipse(brush, center.X + node.pos.X - size, center.Y + node.pos.Y - size, size * 2, size * 2)
        End Using
        ' A width of 0 or less draws no outline.
        If node.style("width") > 0 Then
            'draw an edge
            Dim pen As Pen
            pen = New Pen(CType(node.style("color"), Color), CSng(node.style("width")))
            pen.DashStyle = node.style("dashstyle")
            g.DrawEllipse(pen, center.X + node.pos.X - size, center.Y + node.pos.Y - size, size * 2, size * 2)
            pen.Dispose()
        End If

        'label
        If node.style("label") Then
            ' byname shows the id, and otherwise the node's title, which comes from the node
            ' element's text.
            Dim labelText As String = If(node.style("byname"), node.id, node.title)
            Dim font = node.style("font")
            Dim textBrush As New SolidBrush(node.style("labelcolor"))
            Dim textSize As SizeF = g.MeasureString(labelText, font)
            ' labelopacity is used as the alpha from 0 to 255; the default class gives 100.
            Dim labelExact As Color = Color.FromArgb(node.style("labelopacity"), CType(node.style("labelbackground"), Color))
            Dim labelRect As Rectangle
            ' The label starts 7 units right of and 4 units below the node's point. Its box is
            ' then widened by 1 unit on each side.
            labelRect = New Rectangle(center.X + node.pos.X + 7, center.Y + node.pos.Y + 4, CType(textSize.Width, Integer), CType(textSize.Height, Integer))

            labelRect.X -= 1
            labelRect.Width += 2
            Using brush As New SolidBrush(labelExact)
                g.FillRectangle(brush, labelRect)
            End Using
            g.DrawString(labelText, font, textBrush, center.X + node.pos.X + 7, center.Y + node.pos.Y + 4)
            textBrush.Dispose()
        End If
        ' A locked node gets a dotted gray ring 5 units outside its circle.
        If node.isLocked Then
            'draw a line around
            Dim diameter As Integer = size + 5
            Dim pen As New Pen(Color.Gray)
            pen.DashStyle = DashStyle.Dot
            g.DrawEllipse(pen, center.X + node.pos.X - diameter, center.Y + node.pos.Y - diameter, diameter * 2, diameter * 2)
            pen.Dispose()
        End If

    End Sub

    'add node and return nodeId - negative number if error
    Public Function addNode(ByVal connectToNodeId As String, Optional ByVal nodeId As String = "", Optional ByVal connectionType As Char = "-") As Integer
        ' Resolves the id to its array index. An unknown id returns -1 without adding anything.
        If Me.nodesIndex.ContainsKey(connectToNodeId) Then
            Return addNode(nodesIndex(connectToNodeId), nodeId, connectionType)
        Else
            'unknown id
            Return -1
        End If
    End Function
    ''' <summary>
    ''' The new node goes into the slot after the last one. It gets a random position that avoids
    ''' every existing node, and an edge keyed new-to-connected, so "&gt;" points at the connected
    ''' node. Returns the new array index, or -1 when the id is already used or the target index is
    ''' past the end.
    ''' </summary>
    Public Function addNode(ByVal connectToNodeIndex As Integer, Optional ByVal nodeId As String = "", Optional ByVal connectionType As Char = "-") As Integer
        Dim newIndex As Integer = nodes.GetUpperBound(0) + 1

        If nodeId = "" Then nodeId = _getNewNodeId()
        If Not nodesIndex.ContainsKey(nodeId) AndAlso connectToNodeIndex <= nodes.GetUpperBound(0) Then
            'add node
            Dim nodePositions As New List(Of String)
            For Each si As cNode In nodes
                nodePositions.Add(si.pos.X & "-" & si.pos.Y)
            Next
            ReDim Preserve nodes(newIndex)
            _addNode(newIndex, nodePositions, nodeId, True)

            _addEdge(nodesIndex(nodeId), connectToNodeIndex, connectionType, "", "")
            Return newIndex
        Else
            Return -1
        End If
    End Function



    'warning: this may change node indexes
    Public Sub nodeRemove(ByVal nodeIndex As Integer)
        'remove node
        'remove all edges connected with this node

        'first, create list of removed edges
        Dim listofRemoves As New List(Of String)
        ' Suppose there are nodes 0..4 and node 1 is removed. This pass drops every key that has 1
        ' at either end. Node 4 then moves into slot 1, and keys "4-2", "3-4" and "4-4" become
        ' "1-2", "3-1" and "1-1".
        For Each ed As KeyValuePair(Of String, cEdge) In edges
            Dim spp As String() = ed.Key.Split("-"c)
            ' This first pass drops every edge touching the removed node, including its self-loop.
            ' Because of that, the re-keyed edges added below cannot collide with an existing
            ' key.
            If Convert.ToInt32(spp(0)) = nodeIndex OrElse Convert.ToInt32(spp(1)) = nodeIndex Then
                'remove this edge
                listofRemoves.Add(ed.Key)
            End If
        Next

        For Each str As String In listofRemoves
            edges.Remove(str)
        Next


        ' Only the removed id leaves nodesIndex. The moved node's entry is pointed at its new
        ' slot, and every other index stays as it was.
        Dim ndId As String = nodes(nodeIndex).id
        nodesIndex.Remove(ndId)
        Dim lastIndex As Integer = nodes.GetUpperBound(0)
        ' When the last node itself is removed, its edges are already gone, nothing is moved, and
        ' only the array shrinks.
        Dim removeLast As Boolean = nodeIndex = lastIndex
        If Not removeLast Then
            'the node is not last
            nodes(nodeIndex) = nodes(lastIndex)

            'index refers to new placement
            nodesIndex(nodes(nodeIndex).id) = nodeIndex
        End If

        listofRemoves.Clear()

        Dim edgesAll As New Dictionary(Of String, cEdge)

        'separate edges - remove or replace the last index by original index
        For Each ed As KeyValuePair(Of String, cEdge) In edges
            Dim spp As String() = ed.Key.Split("-"c)
            ' Self-loops of the moved node keep both ends on the new slot.
            If Convert.ToInt32(spp(0)) = lastIndex AndAlso Convert.ToInt32(spp(1)) = lastIndex Then
                'remove this edge
                listofRemoves.Add(ed.Key)
                edgesAll.Add(nodeIndex & "-" & nodeIndex, ed.Value)
            ElseIf Convert.ToInt32(spp(0)) = lastIndex Then
                listofRemoves.Add(ed.Key)
                edgesAll.Add(nodeIndex & "-" & spp(1), ed.Value)
            ElseIf Convert.ToInt32(spp(1)) = lastIndex Then
                listofRemoves.Add(ed.Key)
                edgesAll.Add(spp(0) & "-" & nodeIndex, ed.Value)
            End If
        Next

        For Each str As String In listofRemoves
            edges.Remove(str)
        Next

        ' The new keys are added only after the old ones are removed, so that each re-keyed edge
        ' replaces its old key.
        If Not removeLast Then
            'add all edges
            For Each edu As KeyValuePair(Of String, cEdge) In edgesAll
                edges.Add(edu.Key, edu.Value)
            Next
        End If

        'remove last node
        nodes(nodes.GetUpperBound(0)) = Nothing

        ' The array loses its last slot, which now holds either the moved node's old place or the
        ' removed node.
        ReDim Preserve nodes(nodes.GetUpperBound(0) - 1)
    End Sub
    ''' <summary>
    ''' Takes the two indices as text and removes only that exact order. The reverse key is not
    ''' tried, so that case returns False.
    ''' </summary>
    Public Function edgeRemove(ByVal nodeIndex1 As String, ByVal nodeIndex2 As String) As Boolean
        Return edges.Remove(nodeIndex1 & "-" & nodeIndex2)
    End Function

    'maximize scale factor, min edge parameter represents minimum distance between nodes and a painting area edge
    Public Sub autoScale(ByVal width As Integer, ByVal height As Integer, Optional ByVal edge As Integer = 30)
        'relocate positions (nodes)
        Dim shiftX, shiftY As Integer
        Dim width2, height2 As Integer
        Dim scale2 As Single = 1.0F, scale3 As Single = 1.0F
        Dim x1, x2, y1, y2 As Integer
        x2 = nodes(0).pos.X : x1 = nodes(0).pos.X : y2 = nodes(0).pos.Y : y1 = nodes(0).pos.Y
        For Each nd As cNode In nodes
            If nd.pos.X > x1 Then x1 = nd.pos.X
            If nd.pos.X < x2 Then x2 = nd.pos.X
            If nd.pos.Y > y1 Then y1 = nd.pos.Y
            If nd.pos.Y < y2 Then y2 = nd.pos.Y
        Next
        ' Shifts the nodes so the smallest ones land edge units from the top-left. For example,
        ' with center.X 300 and the leftmost x at -100, shiftX is 170, the new x is -270, and the
        ' node draws at 300 - 270 = 30.
        shiftX = x2 + Me.center.X - edge : shiftY = y2 + Me.center.Y - edge

        'relocate all nodes
        For Each nd As cNode In nodes
            nd.pos.X -= shiftX : nd.pos.Y -= shiftY
        Next

        ' The size of the bounding box plus a margin of edge units on each side.
        width2 = (x1 - x2) + 2 * edge : height2 = (y1 - y2) + 2 * edge

        If width2 > width Then
            scale2 = width / width2
        End If
        If height2 > height Then
            scale3 = height / height2
        End If

        ' The smaller of the two ratios wins, and the scale is never above 1. For example, a box
        ' 800 wide in a width of 400 gives 0.5.
        Me.scale = If(scale2 < scale3, scale2, scale3)
    End Sub

    ''' <summary>
    ''' The indices are passed on as given. As in _addEdge, a pair that already exists in either
    ''' order is kept as it is.
    ''' </summary>
    Public Sub addEdge(ByVal startNodeIndex As Integer, ByVal endNodeIndex As Integer, Optional ByVal connectionType As Char = "-")
        _addEdge(startNodeIndex, endNodeIndex, connectionType, "", "")
    End Sub
    Public Sub addEdge(ByVal startNodeId As String, ByVal endNodeId As String, Optional ByVal connectionType As Char = "-")
        ' An unknown id throws from the nodesIndex lookup.
        _addEdge(nodesIndex(startNodeId), nodesIndex(endNodeId), connectionType, "", "")
    End Sub
    ''' <summary>
    ''' Returns False for an unknown old id. The new id must be unused and made of letters and
    ''' digits only, so it still fits edgePattern when getXML writes the edges back out.
    ''' </summary>
    Public Function nodeRename(ByVal nodeId As String, ByVal newNodeId As String) As Boolean
        If nodesIndex.ContainsKey(nodeId) Then
            If nodesIndex.ContainsKey(newNodeId) Then
                Throw New Exception("This node id has already been added")
            End If
            If Not Regex.IsMatch(newNodeId, "^[a-zA-Z0-9]+$") Then
                Throw New Exception("Invalid node id, please use only [a-zA-Z0-9].")
            End If
            Dim idx As Integer = nodesIndex(nodeId)
            nodes(idx).id = newNodeId
            nodesIndex.Remove(nodeId)
            nodesIndex.Add(newNodeId, idx)

            Return True
        Else
            Return False
        End If
    End Function

    Public Function getXML() As XElement
        'settings
        Dim elementSettings, elementNodes, elementEdges, xmln As XElement
        Dim regexMatch As Match
        elementSettings = <settings>
                              <setting name="center" x=<%= settings.center.X %> y=<%= settings.center.Y %>/>
                              <setting name="background" value=<%= ColorTranslator.ToHtml(settings.color) %>/>
                              <setting name="distance" value=<%= settings.distance %>/>
                              <setting name="gravitation" value=<%= If(settings.gravitation = gravitationType.horizontal, "horizontal", If(settings.gravitation = gravitationType.vertical, "vertical", "none")) %>/>
                              <setting name="scale" value=<%= Math.Round(settings.scale * 100) %>/>
                          </settings>

        'nodes
        elementNodes = <nodes></nodes>
        With elementNodes
            For Each nd As cNode In nodes
                ' Optional parts are written only when they differ from the default: text, the
                ' lock, a class other than default:node, and a non-empty style.
                xmln = <node id=<%= nd.id %> x=<%= nd.pos.X %> y=<%= nd.pos.Y %>/>
                With xmln
                    If nd.title <> "" Then .Value = nd.title
                    If nd.isLocked Then .SetAttributeValue("lock", "true")
                    If nd.style.className <> "default:node" Then .SetAttributeValue("class", nd.style.className) 'default
                    If Not nd.style.all = "" Then .SetAttributeValue("style", nd.style.all)
                End With
                .Add(xmln)
            Next
        End With

        'edges
        elementEdges = <edges></edges>

        With elementEdges
            For Each ed As KeyValuePair(Of String, cEdge) In edges
                regexMatch = Regex.Match(ed.Key, "^([0-9]+)-([0-9]+)$")
                If regexMatch.Success Then
                    ' Turns the index key back into ids with the type char between them. For
                    ' example, key "0-2" with type ">" and ids a and c gives "a>c", which load
                    ' parses the same way.
                    xmln = <edge value=<%= nodes(CInt(regexMatch.Groups(1).Value)).id & ed.Value.type & nodes(CInt(regexMatch.Groups(2).Value)).id %>/>
                    With xmln
                        If ed.Value.style.className <> "default:edge" Then .SetAttributeValue("class", ed.Value.style.className) 'default
                        If Not ed.Value.style.all = "" Then .SetAttributeValue("style", ed.Value.style.all)
                    End With
                    .Add(xmln)
                End If
            Next
        End With

        'graph
        xmln = <graph>
                   <%= elementSettings %>
                   <%= styleClassManager.getClassesAsXml() %>
                   <%= elementNodes %>
                   <%= elementEdges %>
               </graph>

        Return xmln
    End Function

    ''' <summary>
    ''' Turns the pointer position into node coordinates by dividing by scale and subtracting
    ''' center. It hits a node when the distance is no more than the size its cPropertyNode reports.
    ''' The first node in array order wins, and selNode is left unchanged on a miss.
    ''' </summary>
    Public Function selNodeByPosition(ByRef selNode As Integer, ByVal position As Point) As Boolean
        ' selNode - must be set over its initial value 
        For i As Integer = 0 To nodes.GetUpperBound(0)
            'check if the position match
            If Math.Sqrt((position.X / scale - center.X - nodes(i).pos.X) ^ 2 + (position.Y / scale - center.Y - nodes(i).pos.Y) ^ 2) <= Me(i).size Then
                'is inside this node
                selNode = i
                Return True
            End If
        Next
        Return False
    End Function

    Public Function getNodeEdges(Optional ByVal nodeIndex As Integer = -1) As Dictionary(Of String, String())
        'if index is set, select only edges with this node or return all edges
        Dim result As New Dictionary(Of String, String())
        Dim details As String()
        For Each sr As KeyValuePair(Of String, cEdge) In Me.edges
            details = sr.Key.Split("-"c)
            ' The default of -1 returns every edge. The key parts are text and are compared with
            ' the integer index here.
            If nodeIndex = -1 OrElse details(0) = nodeIndex OrElse details(1) = nodeIndex Then
                ' Each value holds the from id, the type char, the to id, and then the from and to
                ' indices as text.
                result.Add(sr.Key, New String() {nodes(CInt(details(0))).id, sr.Value.type, nodes(CInt(details(1))).id, details(0), details(1)})
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds a new dictionary of new wrappers on every call, keyed by node id.
    ''' </summary>
    Public Function getNodes() As Dictionary(Of String, cPropertyNode)
        Dim result As New Dictionary(Of String, cPropertyNode)

        For Each nd As cNode In nodes
            result.Add(nd.id, New cPropertyNode(nd))
        Next

        Return result
    End Function

    Default Public ReadOnly Property node(ByVal id As String) As cPropertyNode
        Get
            ' An unknown id throws from the nodesIndex lookup, which sits outside the Try of the
            ' index overload.
            Return Me.node(Me.nodesIndex(id))
        End Get
    End Property
    Default Public ReadOnly Property node(ByVal index As Integer) As cPropertyNode
        Get
            Try
                ' An index out of range is caught here and returns Nothing.
                Return New cPropertyNode(nodes(index))
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Public ReadOnly Property styleClass(ByVal id As String) As cPropertyStyle
        Get
            Try
                ' Any exception from getClass gives Nothing instead of an error.
                Return New cPropertyStyle(styleClassManager.getClass(id), id)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Public Sub styleClassCreate(ByVal id As String)
        styleClassManager.createNewStyle(id)
    End Sub
    ''' <summary>
    ''' Points the style of every node and edge in class classId at newClassId.
    ''' </summary>
    Friend Sub styleClassRename(ByVal classId As String, ByVal newClassId As String)
        ' Only the className on node and edge styles changes here.
        For Each nd As cNode In nodes
            If nd.style.className = classId Then nd.style.className = newClassId
        Next
        For Each ed As cEdge In edges.Values
            If ed.style.className = classId Then ed.style.className = newClassId
        Next
    End Sub
    Public ReadOnly Property settings As cPropertyGraph
        Get
            Return prop
        End Get
    End Property
    Public ReadOnly Property classesNames As List(Of String())
        Get
            Return styleClassManager.getClassesNames
        End Get
    End Property

    Public ReadOnly Property edge(ByVal id As String) As cPropertyEdge
        Get
            ' Turns every connector into "-" and splits, so "a>b", "a<b" and "a-b" all look up the
            ' pair a and b. An unknown id throws.
            Dim strs As String() = id.Replace(">", "-").Replace("<", "-").Replace("=", "-").Split("-"c)
            Return Me.edge(nodesIndex(strs(0)), nodesIndex(strs(1)))
        End Get
    End Property

    Public ReadOnly Property edge(ByVal index1 As Integer, ByVal index2 As Integer) As cPropertyEdge
        Get
            Dim foundEdge As cEdge
            ' Tries both orders because only one of them is ever stored. Returns Nothing when
            ' neither exists.
            If edges.ContainsKey(index1 & "-" & index2) Then
                foundEdge = edges(index1 & "-" & index2)
            ElseIf edges.ContainsKey(index2 & "-" & index1) Then
                foundEdge = edges(index2 & "-" & index1)
            Else
                Return Nothing
            End If
            Return New cPropertyEdge(foundEdge)
        End Get
    End Property

    ''' <summary>
    ''' Returns the total speed from the most recent organize step. It is 0 before any step and
    ''' keeps its last value until organize runs again.
    ''' </summary>
    Public ReadOnly Property velocity() As Single
        Get
            Return statsVelocity
        End Get
    End Property

End Class
