Imports System.IO
Imports System.Reflection
Imports GraphEditor

''' <summary>
''' Drives the real editor window: menus by PerformClick, the canvas through its own mouse and key
''' events, and the jobs behind file dialogs through the methods the dialogs hand the file to.
''' </summary>
Public Class EditorTests
    Implements IDisposable

    ''' <summary>
    ''' Reflection reaches private and protected instance members, such as the canvas's OnMouseDown
    ''' and the window's selectedNode field, which the tests drive directly instead of through real
    ''' input.
    ''' </summary>
    Private Const anyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly window As New EditorWindow()
    ''' <summary>
    ''' Each test instance gets its own randomly named temp folder, and Dispose deletes it with
    ''' everything written into it.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Showing the window and pumping pending messages gives the controls a live handle before any
    ''' test touches them, so focus and painting behave as they would for a user.
    ''' </summary>
    Public Sub New()
        window.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The X11 key-state table is a static field, so a Ctrl left held by a test such as
        ' ctrlClickLinksNodesOrAddsALinkedNode would otherwise stay down for the next test.
        holdCtrl(False)
        window.Dispose()
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' The overload is picked by the arguments' runtime types, so loadGraph receives a String path
    ''' or an XElement depending on what is passed. No argument may be Nothing, since its GetType
    ''' would throw.
    ''' </summary>
    Private Function invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Dim types = args.Select(Function(a) a.GetType()).ToArray()
        Return target.GetType().GetMethod(name, anyMember, Nothing, types, Nothing).Invoke(target, args)
    End Function

    ''' <summary>
    ''' The private field holds the selected node's index, and the tests below expect -1 when
    ''' nothing is selected.
    ''' </summary>
    Private Function selectedNode() As Integer
        Return CInt(GetType(EditorWindow).GetField("selectedNode", anyMember).GetValue(window))
    End Function

    ''' <summary>
    ''' Mono reads Control.ModifierKeys from the key states its X11 keyboard has seen; this sets Ctrl
    ''' there as a user's key press does.
    ''' </summary>
    Private Sub holdCtrl(held As Boolean)
        Dim keyboard = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim states = CType(keyboard.GetType().GetField("key_state_table", anyMember).GetValue(keyboard), Byte())
        ' The table is indexed by virtual key code, and &H80 is the high bit that marks a key as
        ' down.
        states(Keys.ControlKey) = If(held, CByte(&H80), CByte(0))
    End Sub

    ''' <summary>
    ''' Mouse events in canvas pixels; at scale 1 a node at (x, y) is at pixel center + (x, y).
    ''' </summary>
    Private Sub mouse(eventName As String, x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.Left, Optional delta As Integer = 0)
        invoke(window.canvas, eventName, New MouseEventArgs(button, 1, x, y, delta))
    End Sub

    ''' <summary>
    ''' This is a press and release at one spot with no move in between, which the canvas treats as
    ''' a click rather than a drag.
    ''' </summary>
    Private Sub click(x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.Left)
        mouse("OnMouseDown", x, y, button)
        mouse("OnMouseUp", x, y, button)
    End Sub

    Private Sub placeNodes(ParamArray positions() As Point)
        For i As Integer = 0 To positions.Length - 1
            window.graph.node(i).position = positions(i)
        Next
    End Sub

    <Fact>
    Public Sub opensOnANewTwoNodeDiagram()
        ' A fresh window starts with nodes "0" and "1" linked by one edge, shown as the first list
        ' row {"0", "-", "1"}.
        Assert.Equal({"0", "1"}, window.graph.getNodes().Keys.ToArray())
        Assert.Same(window.graph.settings, window.PropertyGrid1.SelectedObject)
        Assert.Equal(Color.Black.ToArgb(), window.canvas.BackColor.ToArgb())
        Assert.Equal({"0", "-", "1"}, window.ListView1.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
        Assert.Equal(View.Details, window.ListView1.View)

        ' A third node is added so the check after File > New shows the graph was replaced by a
        ' fresh two-node one.
        window.graph.addNode(0)
        window.MenuFileNew.PerformClick()
        Assert.Equal(2, window.graph.getNodes().Count)
        Assert.Equal(200, window.graph.settings.distance)
    End Sub

    <Fact>
    Public Sub opensAndSavesAFileWithTheEditorBlock()
        Dim image = Path.Combine(folder, "back.png")
        Using bitmap As New Bitmap(20, 20)
            bitmap.Save(image, Imaging.ImageFormat.Png)
        End Using
        Dim file = Path.Combine(folder, "graph.xml")
        Dim xml = <graph>
                      <settings><setting name="background" value="White"/></settings>
                      <classes><class id="big" class="default" style="size:30"/><class id="huge" class="big"/></classes>
                      <nodes><node id="a" x="5" y="6" class="huge">A</node></nodes>
                      <edges>a-b</edges>
                      <editor>
                          <setting name="auto" value="true"/><setting name="speed" value="fast"/><setting name="image" value=<%= image %>/>
                      </editor>
                  </graph>
        xml.Save(file)

        invoke(window, "loadGraph", file)
        Assert.Equal(New Point(5, 6), window.graph.node("a").position)
        Assert.Equal(Color.White.ToArgb(), window.canvas.BackColor.ToArgb())
        ' In the editor block, auto=true starts the organization timer, and speed=fast sets its
        ' interval to 10 ms.
        Assert.True(window.MenuOrganizationAuto.Checked AndAlso window.OrgTimer.Enabled)
        Assert.Equal(10, window.OrgTimer.Interval)
        Assert.True(window.MenuFileSave.Enabled)
        ' Class "huge" names "big" as its parent, so the tree lists it as the single child under
        ' big's node.
        Assert.Equal("huge", window.TreeView1.Nodes.Find("big", False).Single().Nodes.Cast(Of TreeNode).Single().Name)

        ' This turns auto organization off before the move, so the timer cannot shift node a
        ' between the move and the save, and the saved auto setting reads "false".
        window.MenuOrganizationAuto.PerformClick()
        window.graph.node("a").position = New Point(70, 80)
        window.MenuFileSave.PerformClick()
        Dim saved = XElement.Load(file)
        Assert.Equal("70", saved.<nodes>.<node>.First().@x)
        Assert.Equal({"false", "fast", image}, saved.<editor>.<setting>.Select(Function(s) s.@value).ToArray())

        window.MenuFileNew.PerformClick()
        Assert.False(window.MenuFileSave.Enabled)
    End Sub

    <Fact>
    Public Sub resolvesARelativeBackgroundImageBesideTheOpenedFile()
        Using bitmap As New Bitmap(20, 10)
            bitmap.Save(Path.Combine(folder, "bg.png"), Imaging.ImageFormat.Png)
        End Using
        ' Set as loadGraph(path) sets it; the XElement overload throws where that one shows a message.
        GetType(EditorWindow).GetField("openedFile", anyMember).SetValue(window, Path.Combine(folder, "graph.xml"))

        invoke(window, "loadGraph", <graph><edges>a-b</edges><editor><setting name="image" value="bg.png"/></editor></graph>)

        Assert.Equal(New Size(20, 10), CType(GetType(EditorWindow).GetField("canvasImage", anyMember).GetValue(window), Image).Size)
    End Sub

    <Fact>
    Public Sub exportsTheCanvasAsPng()
        placeNodes(New Point(0, 0), New Point(100, 0))
        Dim file = Path.Combine(folder, "export.png")
        invoke(window, "exportImage", file, Imaging.ImageFormat.Png)
        Using exported As New Bitmap(file)
            Assert.Equal(window.canvas.Size, exported.Size)
            ' With scale 1 and center (300, 200), node 0 at (0, 0) is drawn at pixel (300, 200),
            ' filled with the default node background.
            Assert.Equal(Color.YellowGreen.ToArgb(), exported.GetPixel(300, 200).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub organizationMenuArrangesTheNodes()
        window.MenuOrganizationCircle.PerformClick()
        ' Two free nodes on a circle of the default distance 200 land half a turn apart, at (200,
        ' 0) and (-200, 0).
        Assert.Equal(New Point(200, 0), window.graph.node(0).position)
        Assert.Equal(New Point(-200, 0), window.graph.node(1).position)

        window.MenuOrganizationOrganize.PerformClick()
        Dim p0 = window.graph.node(0).position, p1 = window.graph.node(1).position
        Assert.InRange(Math.Sqrt((p0.X - p1.X) ^ 2 + (p0.Y - p1.Y) ^ 2), 190, 230)

        window.MenuOrganizationRandomize.PerformClick()
        Assert.NotEqual(p0, window.graph.node(0).position)

        window.MenuOrganizationSpeedFast.PerformClick()
        Assert.False(window.MenuOrganizationSpeedNormal.Checked)
        Assert.Equal(10, window.OrgTimer.Interval)
        window.MenuOrganizationCircle.PerformClick()
        window.MenuOrganizationAuto.PerformClick()
        ' Auto organization runs on the timer, so this pumps messages for up to one second until a
        ' tick moves node 0 off its circle spot.
        Dim until = DateTime.Now.AddSeconds(1)
        Do While window.graph.node(0).position = New Point(200, 0) AndAlso DateTime.Now < until
            Application.DoEvents()
        Loop
        Assert.NotEqual(New Point(200, 0), window.graph.node(0).position)
    End Sub

    <Fact>
    Public Sub editMenuSetsGravitationAndScalesToFit()
        window.MenuEditGravitationVertical.PerformClick()
        Assert.Equal(GraphLibrary.Graph.gravitationType.vertical, window.graph.settings.gravitation)
        Assert.False(window.MenuEditGravitationNone.Checked)

        placeNodes(New Point(-1000, 0), New Point(1000, 0))
        window.MenuEditAutoScale.PerformClick()
        ' The nodes span 2000 pixels and a 30-pixel margin is kept on each side, giving 2060. The
        ' library test also fits 740 + 60 = 800 into width 400 at scale 0.5.
        Assert.Equal(CSng(window.canvas.Width / 2060), window.graph.settings.scale)
    End Sub

    <Fact>
    Public Sub viewMenuShowsAxesAGridThatDragsSnapToAndHidesTheProperties()
        window.MenuViewAxes.PerformClick()
        Assert.True(window.graph.axes AndAlso window.graph.axesCenter)

        window.MenuViewMatrix.PerformClick()
        Assert.False(window.graph.axes)
        placeNodes(New Point(0, 0), New Point(200, 0))
        ' This grabs node 0 at its center. The raw move of (44, 16) snaps to the nearest multiples
        ' of 30: 44 is closer to 30 than to 60, and 16 is closer to 30 than to 0.
        mouse("OnMouseDown", 300, 200)
        mouse("OnMouseMove", 344, 216)
        Assert.Equal(New Point(30, 30), window.graph.node(0).position)
        mouse("OnMouseUp", 344, 216)

        window.MenuViewProperties.PerformClick()
        Assert.True(window.SplitContainer1.Panel1Collapsed)
    End Sub

    <Fact>
    Public Sub clickSelectsAndDragMovesANodeKeepingItsLock()
        placeNodes(New Point(0, 0), New Point(100, 0))
        ' The press lands 3 by 2 pixels off node 0's center. That offset is kept while dragging,
        ' so the release at (353, 242) puts the node at (353 - 300 - 3, 242 - 200 - 2) = (50, 40).
        mouse("OnMouseDown", 303, 202)
        Assert.Equal(0, selectedNode())
        Assert.True(window.canvas.Focused)
        Assert.Equal("0", DirectCast(window.PropertyGrid1.SelectedObject, GraphLibrary.cPropertyNode).name)
        mouse("OnMouseMove", 353, 242)
        mouse("OnMouseUp", 353, 242)
        Assert.Equal(New Point(50, 40), window.graph.node(0).position)
        Assert.False(window.graph.node(0).lock)

        ' A right click on node 1 at (400, 200) toggles its lock but leaves node 0 selected.
        click(400, 200, MouseButtons.Right)
        Assert.True(window.graph.node(1).lock)
        Assert.Equal(0, selectedNode())
    End Sub

    <Fact>
    Public Sub ctrlClickLinksNodesOrAddsALinkedNode()
        placeNodes(New Point(0, 0), New Point(100, 0))
        click(300, 200)
        holdCtrl(True)
        ' Ctrl-clicking empty canvas at (250, 350) adds a node at (-50, 150) linked to the
        ' selected node 0. Ctrl-clicking node 2 afterwards links to it without adding a node.
        click(250, 350)
        holdCtrl(False)
        Assert.Equal(New Point(-50, 150), window.graph.node(2).position)
        Assert.NotNull(window.graph.edge("0-2"))

        click(400, 200)
        holdCtrl(True)
        click(250, 350)
        Assert.NotNull(window.graph.edge("1-2"))
        Assert.Equal(3, window.graph.getNodes().Count)
    End Sub

    <Fact>
    Public Sub emptyCanvasPansAndTheWheelZooms()
        placeNodes(New Point(0, 0), New Point(100, 0))
        click(300, 200)
        ' A press on empty canvas clears the selection and shows the graph settings. Dragging from
        ' (20, 30) to (50, 70) shifts the center by (30, 40), from (300, 200) to (330, 240).
        mouse("OnMouseDown", 20, 30)
        Assert.Equal(-1, selectedNode())
        Assert.Same(window.graph.settings, window.PropertyGrid1.SelectedObject)
        mouse("OnMouseMove", 50, 70)
        mouse("OnMouseUp", 50, 70)
        Assert.Equal(New Point(330, 240), window.graph.settings.center)

        ' One wheel notch down (delta -120) scales by 0.95 and moves the center to the asserted
        ' (346, 252).
        mouse("OnMouseWheel", 50, 70, MouseButtons.None, -120)
        Assert.Equal(0.95F, window.graph.settings.scale)
        Assert.Equal(New Point(346, 252), window.graph.settings.center)
    End Sub

    <Fact>
    Public Sub deleteKeyRemovesTheSelectedNode()
        placeNodes(New Point(0, 0), New Point(100, 0))
        click(400, 200)
        invoke(window.canvas, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal({"0"}, window.graph.getNodes().Keys.ToArray())
        Assert.Equal(-1, selectedNode())
    End Sub

    <Fact>
    Public Sub edgesTabListsTheSelectedNodesEdgesAndDeletesOne()
        ' Node c is added linked to node 1, so selecting node 1 lists two edges, 0-1 and 1-c.
        window.graph.addNode(1, "c")
        placeNodes(New Point(0, 0), New Point(100, 0), New Point(200, 0))
        window.TabControl1.SelectedTab = window.TabEdges
        click(400, 200)
        Assert.Equal(2, window.ListView1.Items.Count)
        Dim first = window.ListView1.Items(0)
        ' In the row {"0", "-", "1"}, the selected node 1 in column 2 is shown bold and the other
        ' end is not.
        Assert.True(first.SubItems(2).Font.Bold)
        Assert.False(first.SubItems(0).Font.Bold)
        Assert.NotNull(window.PropertyGrid2.SelectedObject)

        ' The Delete key on the list removes the edge whose key is the row's Name.
        invoke(window.ListView1, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        Assert.False(window.graph.getNodeEdges().ContainsKey(first.Name))
        Assert.Equal(1, window.graph.getNodeEdges().Count)
    End Sub
End Class
