Imports GraphLibrary

' The library keeps the last graph in one shared module, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds its own Graph, but styles read the last graph and its classes through the
''' shared base module, which is why parallel runs are switched off above.
''' </summary>
Public Class GraphTests
    ''' <summary>
    ''' The scale 50 is read as 0.5. The edge value 'a&amp;gt;b' is the directed edge a&gt;b, and
    ''' edge b-c creates node c, which the node list lacks.
    ''' </summary>
    Private Const sampleXml As String =
        "<graph>" &
        "<settings><setting name='center' x='10' y='20'/><setting name='background' value='White'/>" &
        "<setting name='distance' value='150'/><setting name='gravitation' value='vertical'/><setting name='scale' value='50'/></settings>" &
        "<classes><class id='big' class='default' style='size:30'/><class id='huge' class='big' style='width:5'/></classes>" &
        "<nodes><node id='a' x='5' y='-7' lock='true' class='huge' style='background:#0000FF'>Alpha</node><node id='b' x='40' y='60'/></nodes>" &
        "<edges><edge value='a&gt;b' style='width:3'/><edge value='b-c'/></edges>" &
        "</graph>"

    Private Function loaded(Optional data As String = sampleXml) As Graph
        Dim g As New Graph()
        g.load(XElement.Parse(data))
        Return g
    End Function

    <Fact>
    Public Sub loadByStringReadsEdgesAndSkipsWhatDoesNotMatch()
        Dim g As New Graph()
        ' Each comma item must be name, connector, name. " c-d" with its leading space and the
        ' bare "x" match nothing and are dropped, leaving nodes a, b, c.
        g.loadByString("a-b,b>c, c-d,x")

        Assert.Equal({"a", "b", "c"}, g.getNodes().Keys.ToArray())
        Dim edges = g.getNodeEdges()
        Assert.Equal({"0-1", "1-2"}, edges.Keys.ToArray())
        ' An edge entry holds first name, connector, second name, then both indexes, and it is
        ' keyed "index-index".
        Assert.Equal({"a", "-", "b", "0", "1"}, edges("0-1"))
        Assert.Equal(">", g.edge("b>c").ConnectionType)
    End Sub

    <Fact>
    Public Sub loadTakesSettingsClassesNodesAndEdgesAndGetXmlGivesThemBack()
        Dim g = loaded()
        Assert.Equal(New Point(10, 20), g.settings.center)
        Assert.Equal(150, g.settings.distance)
        Assert.Equal(0.5F, g.settings.scale)
        Assert.Equal(Graph.gravitationType.vertical, g.settings.gravitation)
        Dim a = g.node("a")
        Assert.Equal(New Point(5, -7), a.position)
        Assert.True(a.lock)
        Assert.Equal("Alpha", a.text)
        Assert.Equal("huge", a.ClassStyle)
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), a.background.ToArgb())
        Assert.False(g.node("b").lock)
        Assert.Equal(3, g.edge("a-b").width)

        ' A graph rebuilt from getXML must keep settings, classes, node styles, the edge direction
        ' and node c's computed position.
        Dim again = loaded(g.getXML().ToString())
        Assert.Equal(New Point(10, 20), again.settings.center)
        Assert.Equal(Color.White.ToArgb(), again.settings.color.ToArgb())
        Assert.Equal(150, again.settings.distance)
        Assert.Equal(0.5F, again.settings.scale)
        Assert.Equal(Graph.gravitationType.vertical, again.settings.gravitation)
        Assert.Equal(New Point(5, -7), again.node("a").position)
        Assert.True(again.node("a").lock)
        Assert.Equal("Alpha", again.node("a").text)
        Assert.Equal("huge", again.node("a").ClassStyle)
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), again.node("a").background.ToArgb())
        Assert.Equal(30, again.node("a").size)
        Assert.Equal(g.node("c").position, again.node("c").position)
        Assert.Equal(">", again.edge("a-b").ConnectionType)
        Assert.Equal(3, again.edge("a-b").width)
        Assert.Equal({"big", "default"}, again.classesNames.First(Function(c) c(0) = "big"))
    End Sub

    <Fact>
    Public Sub loadByStringApPlacesXAndYAndTitlesTheRest()
        Assert.Equal("0>x,0>1,1>x", cAP.parse("x + [x]"))
        Dim g As New Graph()
        g.loadByStringAP({"a = x", "b = a+[a]"})

        ' The ordering puts x first and y second, then the rest, so the check does not depend on
        ' the dictionary's key order.
        Assert.Equal({"x", "y", "1"}, g.getNodes().Keys.OrderBy(Function(k) k <> "x").ThenBy(Function(k) k <> "y").ToArray())
        Assert.Equal(New Point(200, 0), g.node("x").position)
        Assert.Equal(New Point(-150, 0), g.node("y").position)
        Assert.True(g.node("x").lock AndAlso g.node("y").lock)
        Assert.Equal("Y", g.node("y").text)
        Assert.Equal("AN", g.node("1").text)
        Assert.Equal(400, g.settings.distance)
    End Sub

    <Fact>
    Public Sub arrayToStringReplacesEarlierNamesAndThrowsWithoutEquals()
        ' Earlier names are replaced as plain text with no parentheses, so b=a*2 becomes x+1*2.
        Assert.Equal("x+1*2", cAP.arrayToString({"a = x+1", "b=a*2"}))
        Assert.Null(cAP.arrayToString({}))
        Assert.ThrowsAny(Of ArgumentException)(Sub() cAP.arrayToString({"a=x", "b"}))
    End Sub

    <Fact>
    Public Sub addNodeAndAddEdgeLinkByIdAndIndex()
        Dim g As New Graph()
        g.loadByString("a-b")

        ' Adding from node a gives index 2, named "0", and a new edge a-0. An unknown id or an
        ' existing name returns -1 and adds nothing.
        Assert.Equal(2, g.addNode("a"))
        Assert.Equal("0", g.node(2).name)
        Assert.Equal(3, g.addNode(1, "n", ">"c))
        Assert.Equal(">", g.edge("n-b").ConnectionType)
        Assert.Equal(-1, g.addNode("unknown"))
        Assert.Equal(-1, g.addNode(0, "a"))
        Assert.Equal(4, g.getNodes().Count)

        ' addEdge("b", "0") is found as edge "0-b". addEdge(1, 0) hits the existing a-b, whose "-"
        ' stays. The four edges are a-b, a-0, n-b and 0-b.
        g.addEdge("b", "0")
        g.addEdge(1, 0, "="c)
        Assert.NotNull(g.edge("0-b"))
        Assert.Equal("-", g.edge("a-b").ConnectionType)
        Assert.Equal(4, g.getNodeEdges().Count)
    End Sub

    <Fact>
    Public Sub nodeRemoveMovesTheLastNodeIntoTheGapAndRekeysItsEdges()
        Dim g As New Graph()
        g.loadByString("a-b,b-c,c>d,d-d")

        ' Removing b drops a-b and b-c, d moves from index 3 into slot 1, c>d becomes key "2-1",
        ' and d-d becomes "1-1", which leaves a with no edges.
        g.nodeRemove(1)

        Assert.Equal("d", g.node(1).name)
        Assert.Equal(3, g.getNodes().Count)
        Dim edges = g.getNodeEdges()
        Assert.Equal({"1-1", "2-1"}, edges.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal({"c", ">", "d", "2", "1"}, edges("2-1"))
        Assert.Empty(g.getNodeEdges(0))
    End Sub

    <Fact>
    Public Sub edgeRemoveTakesTheKeyInItsOrder()
        Dim g As New Graph()
        g.loadByString("a-b")
        ' The edge was stored as "0-1", so the reversed pair finds nothing and returns False.
        Assert.False(g.edgeRemove("1", "0"))
        Assert.True(g.edgeRemove("0", "1"))
        Assert.Empty(g.getNodeEdges())
    End Sub

    <Fact>
    Public Sub nodeRenameChecksTheNewId()
        Dim g As New Graph()
        g.loadByString("a-b")

        Assert.True(g.nodeRename("a", "z"))
        Assert.Equal("z", g.node(0).name)
        Assert.Equal("z-b", g.getXML().<edges>.<edge>.@value)
        Assert.False(g.nodeRename("a", "q"))
        ' Renaming to an id already in use, or to one containing a space, throws. Renaming a
        ' missing id only returns False.
        Assert.Throws(Of Exception)(Sub() g.nodeRename("z", "b"))
        Assert.Throws(Of Exception)(Sub() g.nodeRename("z", "no way"))
        g.node("z").name = "y"
        Assert.Equal("y", g.node(0).name)
    End Sub

    <Fact>
    Public Sub unsetStyleValuesComeFromTheClassChain()
        Dim g = loaded()
        Dim a = g.node("a")
        ' Node a's width 5 comes from huge, its size 30 from big, and its own blue overrides the
        ' background. Node b uses only the default class.
        Assert.Equal(5, a.width)
        Assert.Equal(30, a.size)
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), a.background.ToArgb())
        Assert.Equal(Color.YellowGreen.ToArgb(), g.node("b").background.ToArgb())
        Assert.Equal(10, g.node("b").size)
        Assert.Equal(Color.Blue.ToArgb(), g.edge("b-c").color.ToArgb())

        ' After the class change the width comes from the default chain, and the asserted Red
        ' shows a's own blue no longer applies.
        a.ClassStyle = "big"
        Assert.Equal(2, a.width)
        Assert.Equal(Color.Red.ToArgb(), a.background.ToArgb())
    End Sub

    <Fact>
    Public Sub styleClassesAreCreatedRenamedAndKeptFreeOfCycles()
        Dim g = loaded()
        g.styleClassCreate("fresh")
        Assert.NotNull(g.styleClass("fresh"))
        Assert.Throws(Of Exception)(Sub() g.styleClassCreate("big"))
        Dim names = g.classesNames.Count
        Assert.Throws(Of Exception)(Sub() g.styleClassCreate("not valid"))
        Assert.Equal(names, g.classesNames.Count)

        g.styleClass("fresh").name = "renamed"
        Assert.Null(g.styleClass("fresh"))
        Assert.Equal("renamed", g.styleClass("renamed").name)

        Dim big = g.styleClass("big")
        ' huge already derives from big, so making big derive from huge would form a cycle. The
        ' setter throws and the parent stays "default".
        Assert.Throws(Of Exception)(Sub() big.ClassStyle = "huge")
        Assert.Equal("default", big.ClassStyle)
        Assert.Equal(30, big.size)

        g.node("b").ClassStyle = "big"
        ' Renaming big updates every child class and node that names it, so the reload below still
        ' resolves size 30.
        big.name = "large"
        Assert.Equal("large", g.styleClass("huge").ClassStyle)
        Assert.Equal("large", g.node("b").ClassStyle)
        g.load(g.getXML())
        Assert.Equal(30, g.node("b").size)
    End Sub

    <Fact>
    Public Sub labelOpacityOnlyTakesZeroTo255()
        Dim g = loaded()
        Dim b = g.node("b")
        b.labelOpacity = 255
        Assert.Throws(Of Exception)(Sub() b.labelOpacity = 256)
        Assert.Throws(Of Exception)(Sub() b.labelOpacity = -1)
        Assert.Equal(255, b.labelOpacity)
    End Sub

    Private Function linkedPair(a As Point, b As Point) As Graph
        Dim g As New Graph()
        g.loadByString("a-b")
        g.node("a").position = a
        g.node("b").position = b
        Return g
    End Function

    Private Function distanceBetween(g As Graph, id1 As String, id2 As String) As Double
        Dim p1 = g.node(id1).position, p2 = g.node(id2).position
        Return Math.Sqrt((p1.X - p2.X) ^ 2 + (p1.Y - p2.Y) ^ 2)
    End Function

    <Fact>
    Public Sub organizeBringsLinkedNodesToTheirDistanceAndSettles()
        Dim g = linkedPair(New Point(0, 0), New Point(10, 5))

        g.organize(5)
        Dim early = g.velocity
        g.organize(100)

        Assert.InRange(distanceBetween(g, "a", "b"), 110, 140)
        ' The pair settles near its link length, and velocity after 105 steps is under a tenth of
        ' its value after 5.
        Assert.True(g.velocity < early / 10)
    End Sub

    <Fact>
    Public Sub organizeSpreadsNodesThatStartOnOneSpotInBothAxes()
        Dim g As New Graph()
        ' With no positions given, all three nodes start on one spot, and organize must still
        ' spread them apart on both axes.
        g.load(XElement.Parse("<graph><edges>a-b,b-c,c-a</edges></graph>"), False)

        g.organize(100)

        Dim positions = {"a", "b", "c"}.Select(Function(id) g.node(id).position).ToArray()
        Assert.True(positions.Select(Function(p) p.X).Distinct().Count() > 1)
        Assert.True(positions.Select(Function(p) p.Y).Distinct().Count() > 1)
    End Sub

    <Fact>
    Public Sub organizeLeavesLockedNodesAndPullsTowardTheGravitationAxis()
        Dim g As New Graph()
        g.loadByString("a-b,c-c")
        g.node("a").position = New Point(50, 150)
        g.node("b").position = New Point(-60, 200)
        g.node("c").position = New Point(0, -400)
        g.node("c").lock = True
        g.settings.gravitation = Graph.gravitationType.horizontal

        ' Horizontal gravitation pulls free nodes toward Y = 0, while the locked c, linked only to
        ' itself, keeps (0, -400).
        g.organize(200)

        Assert.Equal(New Point(0, -400), g.node("c").position)
        Assert.InRange(Math.Abs(g.node("a").position.Y), 0, 15)
        Assert.InRange(Math.Abs(g.node("b").position.Y), 0, 15)
    End Sub

    <Fact>
    Public Sub circleAndRandomizeMoveOnlyFreeNodes()
        Dim g As New Graph()
        g.loadByString("a-b,b-c,c-d")
        g.node("d").position = New Point(7, 7)
        g.node("d").lock = True

        ' Slots are spaced for all four nodes, 90 degrees apart, but locked d keeps (7, 7), so a,
        ' b and c take 0, 90 and 180 degrees.
        g.circleNodes(200)
        Assert.Equal(New Point(200, 0), g.node("a").position)
        Assert.Equal(New Point(0, 200), g.node("b").position)
        Assert.Equal(New Point(-200, 0), g.node("c").position)
        Assert.Equal(New Point(7, 7), g.node("d").position)

        g.randomizeNodes()
        Assert.Equal(New Point(7, 7), g.node("d").position)
        Assert.Equal(3, {"a", "b", "c"}.Select(Function(id) g.node(id).position).Distinct().Count())
        Assert.DoesNotContain(New Point(-200, 0), {"a", "b", "c"}.Select(Function(id) g.node(id).position))
    End Sub

    <Fact>
    Public Sub autoScaleMovesTheTopLeftNodeToTheEdgeAndShrinksToFit()
        Dim g = linkedPair(New Point(-50, 0), New Point(690, 100))

        ' The span of 740 plus 2 × 30 margin is 800 pixels, and 400 / 800 gives scale 0.5.
        g.autoScale(400, 300, 30)

        Assert.Equal(New Point(30 - 300, 30 - 200), g.node("a").position)
        Assert.Equal(0.5F, g.settings.scale)
    End Sub

    <Fact>
    Public Sub selNodeByPositionHitsOnlyInsideANode()
        Dim g = linkedPair(New Point(0, 0), New Point(100, 0))
        Dim index As Integer = -1

        ' Pixel (405, 205) is 5 by 5 from node b, drawn at center (300, 200) plus (100, 0). The
        ' midpoint (350, 200) misses both nodes, and index keeps its last hit.
        Assert.True(g.selNodeByPosition(index, New Point(300 + 105, 200 + 5)))
        Assert.Equal(1, index)
        Assert.False(g.selNodeByPosition(index, New Point(300 + 50, 200)))
        Assert.Equal(1, index)
    End Sub

    <Fact>
    Public Sub paintDrawsTheGraphThroughAPictureBox()
        Dim g = loaded()
        g.settings.scale = 1
        g.axes = True
        g.axesCenter = True
        ' At scale 1 with center (10, 20), node c at (150, 150) is drawn at pixel (160, 170),
        ' inside the 200-pixel canvas.
        g.node("c").position = New Point(150, 150)
        Using canvas As New PictureBox() With {.Width = 200, .Height = 200},
              bitmap As New Bitmap(200, 200),
              graphics As Graphics = Graphics.FromImage(bitmap)
            g.paint(canvas, New PaintEventArgs(graphics, New Rectangle(0, 0, 200, 200)))
            ' Node a sits at center (10, 20) plus its position (5, -7), filled with its own blue.
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), bitmap.GetPixel(15, 13).ToArgb())
            ' Node b is filled with the default node background.
            Assert.Equal(Color.YellowGreen.ToArgb(), bitmap.GetPixel(50, 80).ToArgb())
        End Using
    End Sub
End Class
