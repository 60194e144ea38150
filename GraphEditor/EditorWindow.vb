' A Windows Forms editor that shows a GraphLibrary graph on a picture-box canvas and lets the user
' select, drag, link, add, lock and delete nodes with the mouse and Delete key. It also edits
' settings, nodes, edges and style classes through three property grids, a tree of classes and an
' edge list. Mouse positions become graph coordinates by dividing by settings.scale and
' subtracting settings.center, and drawing reverses this. MouseDown sets selectedNode, isDragging
' and the drag offsets that MouseMove and MouseUp then read. Files are XML: the graph's own
' element plus an editor element holding auto-organize, speed and background-image settings,
' written by saveGraph and read back by loadGraph.
Imports System.Drawing.Drawing2D

Public Class EditorWindow

    ''' <summary>
    ''' Created in EditorWindow_Load, so no handler may use it before the form has loaded.
    ''' </summary>
    Friend graph As GraphLibrary.Graph
    ''' <summary>
    ''' Index of the selected node, -1 for none; at -1 PropertyGrid1 shows graph.settings instead of
    ''' a node.
    ''' </summary>
    Private selectedNode As Integer = -1
    ''' <summary>
    ''' Index of the node under the cursor, written by selNodeByPosition during MouseMove, -1 when
    ''' none; canvas_Paint draws a gray ring behind it.
    ''' </summary>
    Private selectedNodeMouseOver As Integer = -1
    ''' <summary>
    ''' Graph-space point that was under the cursor when a pan began; MouseMove moves the center so
    ''' that this point stays under the cursor.
    ''' </summary>
    Private canvasDeltaMove As Point
    ''' <summary>
    ''' Cursor divided by scale but without the center offset; canvas_Paint multiplies it by scale
    ''' again to end the Ctrl link preview line at the cursor.
    ''' </summary>
    Private canvasMousePosition As Point
    Private isDragging As Boolean = False
    ''' <summary>
    ''' The dragged node's lock state from before the drag; the node is locked while dragged and
    ''' MouseUp restores this value.
    ''' </summary>
    Private draggingNodeLock As Boolean
    ''' <summary>
    ''' Offset from the cursor to the dragged node's position at press time, so the node keeps its
    ''' offset instead of jumping its center to the cursor.
    ''' </summary>
    Private draggingDelta As Point

    Private imagePath As String
    Private canvasImage As Image
    ''' <summary>
    ''' Out of 255; reloadBackgroundImage paints the background color over the image with alpha 255
    ''' - 100 = 155, so the image stays faint.
    ''' </summary>
    Private imageOpacity As Byte = 100

    ''' <summary>
    ''' Path of the last loaded file; Save writes here and relative image paths are resolved against
    ''' its folder.
    ''' </summary>
    Private openedFile As String

    Public Sub New()
        InitializeComponent()
        ' Load is wired here rather than with Handles, and it must run before any canvas event
        ' because it creates graph.
        AddHandler Me.Load, AddressOf EditorWindow_Load
        AddHandler canvas.MouseDown, AddressOf canvas_MouseDown
    End Sub

    ''' <summary>
    ''' Creates the graph, lets it paint the canvas after canvas_Paint, and opens a new diagram.
    ''' </summary>
    Private Sub EditorWindow_Load(sender As Object, e As EventArgs)
        graph = New GraphLibrary.Graph()
        AddHandler canvas.Paint, AddressOf graph.paint
        MenuFileNew_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Left click selects a node and starts dragging it, or clears the selection and starts panning.
    ''' With Ctrl and a selected node it links to the node clicked, or adds a linked node where the
    ''' canvas is empty. Right click toggles a node's lock.
    ''' </summary>
    Private Sub canvas_MouseDown(sender As Object, e As MouseEventArgs)
        ' A PictureBox gets the Delete key and the wheel only while it has the focus.
        canvas.Focus()
        Dim index As Integer = -1
        ' Hit testing takes the raw pixel location, while placing nodes uses the scaled and
        ' shifted point computed next.
        Dim onNode As Boolean = graph.selNodeByPosition(index, e.Location)
        ' Example: scale 0.5, center (100, 50), click at (300, 200) gives (300/0.5 - 100, 200/0.5
        ' - 50) = (500, 350).
        Dim mouse As New Point(e.X / graph.settings.scale - graph.settings.center.X, e.Y / graph.settings.scale - graph.settings.center.Y)
        If e.Button = MouseButtons.Left Then
            ' Ctrl with a selection is link mode; selectedNode is left unchanged, so several links
            ' can be made from the same node.
            If selectedNode > -1 AndAlso (Control.ModifierKeys And Keys.Control) <> Keys.None Then
                If onNode Then
                    graph.addEdge(selectedNode, index)
                Else
                    ' addNode returns the new node's index, and the node is placed at the
                    ' graph-space point that was clicked.
                    graph.node(graph.addNode(selectedNode)).position = mouse
                End If
            ElseIf onNode Then
                selectedNode = index
                PropertyGrid1.SelectedObject = graph.node(index)
                ' The lock state is saved before forcing the lock on, and canvas_MouseUp restores
                ' it when the drag ends.
                draggingNodeLock = graph.node(index).lock
                graph.node(index).lock = True
                ' Example: node at (500, 360) and mouse at (500, 350) give a delta of (0, 10),
                ' which MouseMove adds back.
                draggingDelta = New Point(graph.node(index).position.X - mouse.X, graph.node(index).position.Y - mouse.Y)
                isDragging = True
            Else
                selectedNode = -1
                PropertyGrid1.SelectedObject = graph.settings
                ' Starts a pan; MouseMove with the left button down then recomputes the center
                ' from this point.
                canvasDeltaMove = mouse
            End If
        ElseIf e.Button = MouseButtons.Right AndAlso onNode Then
            ' PropertyGrid1 is refreshed in MouseUp so that the grid shows the new lock value.
            graph.node(index).lock = Not graph.node(index).lock
        End If
        canvas.Invalidate()
    End Sub

    ''' <summary>
    ''' canvas_Paint reads Control.ModifierKeys, so repainting on key release removes the Ctrl link
    ''' line and resets the cross cursor. It also redraws after a Delete removes a node.
    ''' </summary>
    Private Sub canvas_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles canvas.KeyUp
        canvas.Invalidate()
    End Sub

    Private Sub canvas_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles canvas.KeyDown
        ' Both indexes are reset because they would still point at the removed node. No repaint
        ' happens here; the KeyUp handler redraws once the key is released.
        If e.KeyCode = Keys.Delete Then
            If selectedNode > -1 Then
                graph.nodeRemove(selectedNode)
                selectedNode = -1
                selectedNodeMouseOver = -1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the style-class tree from graph.classesNames, where each entry holds a class name at
    ''' 0 and its parent at 1. Tree keys are class names, so Find locates a parent at any depth. A
    ''' class whose parent is "default" goes at the root, one whose parent is already in the tree
    ''' goes under it, and any other is held in dic until later. Afterwards the named class, if
    ''' found, is selected, which fires AfterSelect and loads PropertyGrid3.
    ''' </summary>
    Private Sub loadClasses(Optional selectedClass As String = "")
        Dim dic = New Dictionary(Of String, List(Of String))
        TreeView1.Nodes.Clear()

        Dim nodes As TreeNodeCollection
        Dim tempTreeNodes As TreeNode()
        For Each classDetail As String() In graph.classesNames
            tempTreeNodes = TreeView1.Nodes.Find(classDetail(1), True)
            ' When an entry names its parent before the parent is in the tree, the entry is
            ' deferred; classes whose parent never appears are never added.
            If tempTreeNodes.Count = 0 Then
                If classDetail(1) = "default" Then
                    nodes = TreeView1.Nodes
                Else
                    If dic.ContainsKey(classDetail(1)) = False Then
                        dic.Add(classDetail(1), New List(Of String))
                    End If
                    dic(classDetail(1)).Add(classDetail(0))
                    Continue For
                End If
            Else
                nodes = tempTreeNodes(0).Nodes
            End If
            nodes.Add(classDetail(0), classDetail(0))
        Next

        ' Each pass places deferred classes whose parents now exist, and dic.Count passes cover a
        ' chain as long as the number of parents. Example order C(B), A(default), B(A): C is
        ' deferred, A and B are placed, and the first pass adds C under B. ContainsKey stops later
        ' passes from adding the same child twice.
        For i As Integer = 1 To dic.Count
            For Each group As KeyValuePair(Of String, List(Of String)) In dic
                tempTreeNodes = TreeView1.Nodes.Find(group.Key, True)
                If tempTreeNodes.Count > 0 Then
                    For Each item As String In group.Value
                        If tempTreeNodes(0).Nodes.ContainsKey(item) = False Then
                            tempTreeNodes(0).Nodes.Add(item, item)
                        End If
                    Next
                End If
            Next
            If dic.Count = 0 Then
                Exit For
            End If
        Next

        TreeView1.ExpandAll()
        If selectedClass <> "" Then
            tempTreeNodes = TreeView1.Nodes.Find(selectedClass, True)
            If tempTreeNodes.Count > 0 Then
                TreeView1.SelectedNode = tempTreeNodes(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the edge list for one node. Each edge key is two node indexes joined by "-", which the
    ''' ListView handlers split again. Values 0 to 2 become the three columns, and values 3 and 4
    ''' are compared with nodeIndex to bold the column on the node's side. Selecting the first item
    ''' fires SelectedIndexChanged, so PropertyGrid2 shows that edge.
    ''' </summary>
    Private Sub loadEdges(Optional nodeIndex As Integer = -1)
        Dim edges As Dictionary(Of String, String()) = graph.getNodeEdges(nodeIndex)
        ListView1.Items.Clear()
        Dim listItem As ListViewItem
        Dim listItemSub As String()
        For Each edge As KeyValuePair(Of String, String()) In edges
            ReDim listItemSub(2)
            listItemSub(0) = edge.Value(0)
            listItemSub(1) = edge.Value(1)
            listItemSub(2) = edge.Value(2)
            listItem = New ListViewItem(listItemSub)
            listItem.Name = edge.Key
            ' Without this, a ListView applies the item's font to every subitem and ignores the
            ' per-column bold fonts below.
            listItem.UseItemStyleForSubItems = False
            If edge.Value(3) = nodeIndex Then
                listItem.SubItems(0).Font = New Font(ListView1.Font, FontStyle.Bold)
            End If
            If edge.Value(4) = nodeIndex Then
                listItem.SubItems(2).Font = New Font(ListView1.Font, FontStyle.Bold)
            End If

            ListView1.Items.Add(listItem)
        Next
        If ListView1.Items.Count > 0 Then
            ListView1.Items(0).Selected = True
        End If
    End Sub

    Private Sub canvas_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles canvas.MouseMove

        ' Updated on every move, so the Ctrl link line follows the cursor even when no drag or pan
        ' is active.
        canvasMousePosition.X = e.X / graph.settings.scale
        canvasMousePosition.Y = e.Y / graph.settings.scale
        If isDragging = True Then
            ' Converts the cursor to graph space and adds the offset kept from MouseDown, giving
            ' the node's new position.
            Dim newPosition As New Point(e.X / graph.settings.scale - graph.settings.center.X + draggingDelta.X, e.Y / graph.settings.scale - graph.settings.center.Y + draggingDelta.Y)
            If MenuViewMatrix.Checked = True Then

                ' Snaps to the 30-pixel grid that canvas_Paint draws: 44 becomes 30 and 46 becomes
                ' 60. Math.Round rounds halves to even, so 45 becomes 60 and 15 becomes 0.
                newPosition = New Point(Math.Round(newPosition.X / 30) * 30, Math.Round(newPosition.Y / 30) * 30)
            End If
            graph.node(selectedNode).position = newPosition
            canvas.Invalidate()
        ElseIf e.Button = Windows.Forms.MouseButtons.Left AndAlso Control.ModifierKeys = Keys.None Then

            ' change canvas center
            graph.settings.center = New Drawing.Point(e.X / graph.settings.scale - canvasDeltaMove.X, e.Y / graph.settings.scale - canvasDeltaMove.Y)
            canvas.Invalidate()
        Else
            ' check node mouse over and refresh if needed
            If graph.selNodeByPosition(selectedNodeMouseOver, New Point(e.X, e.Y)) = True Then
                canvas.Invalidate()
            ElseIf selectedNodeMouseOver >= 0 Then
                selectedNodeMouseOver = -1
                canvas.Invalidate()
            End If
        End If
        ' While Ctrl is held the canvas repaints on every move so the link preview line tracks the
        ' cursor.
        If (Control.ModifierKeys And Keys.Control) <> Nothing Then
            canvas.Invalidate()
        End If
    End Sub

    Private Sub canvas_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles canvas.MouseUp
        If isDragging = True Then
            ' The drag ends here: the original lock is restored and the grid refreshed to show the
            ' new position.
            graph.node(selectedNode).lock = draggingNodeLock
            isDragging = False
            PropertyGrid1.Refresh()
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            PropertyGrid1.Refresh()
        End If
        ' Runs after every button release, so the edge list follows the selection and any edge
        ' just added with Ctrl.
        loadEdges(selectedNode)
    End Sub

    Private Sub canvas_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles canvas.Paint
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.CompositingQuality = CompositingQuality.HighQuality
        ' The background image, grid and hover and selection rings are drawn only at scale 1,
        ' where a node's pixel position is simply center + position. At other scales only the
        ' graph and the link line appear.
        If graph.settings.scale = 1 Then
            If canvasImage IsNot Nothing Then
                ' Drawn at the center offset, so the image pans together with the nodes.
                e.Graphics.DrawImage(canvasImage, graph.settings.center.X, graph.settings.center.Y)
            End If

            If MenuViewMatrix.Checked = True Then
                Dim gridPen As Pen = New Pen(Color.DimGray)
                gridPen.DashStyle = DashStyle.Dot
                ' Each vertical line is dotted once every 30 pixels, and the offset from center.Y
                ' lines the dots up with grid rows. Together with lines every 30 pixels shifted by
                ' center.X Mod 30, this gives a dot at each snap point used by MouseMove.
                gridPen.DashPattern = New Single() {0.5, 29.5}
                gridPen.DashOffset = (0 - graph.settings.center.Y) Mod 30
                ' Runs to Width + 30 so that the column created by the Mod shift at the right edge
                ' is still drawn.
                For i As Integer = 0 To canvas.Width + 30 Step 30
                    e.Graphics.DrawLine(gridPen, i + graph.settings.center.X Mod 30, 0, i + graph.settings.center.X Mod 30, e.ClipRectangle.Height / graph.settings.scale)
                Next
                gridPen.Dispose()
            End If

            If selectedNodeMouseOver >= 0 Then
                ' A filled disc 5 pixels wider than the node's size; graph.paint later draws the
                ' node over its middle, so only a ring shows.
                Dim ringSize As Integer = graph.node(selectedNodeMouseOver).size + 5
                Dim rect As Rectangle = New Rectangle(graph.settings.center.X + graph.node(selectedNodeMouseOver).position.X - ringSize, graph.settings.center.Y + graph.node(selectedNodeMouseOver).position.Y - ringSize, ringSize * 2, ringSize * 2)
                e.Graphics.FillEllipse(Brushes.Gray, rect)
            End If
            If selectedNode >= 0 Then
                ' Radius is size + 8, so the dashed red selection ring lies outside the 5-pixel
                ' hover ring.
                Dim ringSize As Integer = graph.node(selectedNode).size + 8
                Dim rect As Rectangle = New Rectangle(graph.settings.center.X + graph.node(selectedNode).position.X - ringSize, graph.settings.center.Y + graph.node(selectedNode).position.Y - ringSize, ringSize * 2, ringSize * 2)
                Dim selectionPen As New Pen(Color.Red)
                selectionPen.DashPattern = New Single() {10, 5}
                selectionPen.Width = 2
                e.Graphics.DrawEllipse(selectionPen, rect)
                selectionPen.Dispose()

            End If


        End If

        If (selectedNode > -1) AndAlso (Control.ModifierKeys And Keys.Control) <> Nothing Then
            Dim linkPen As New Pen(Color.Red, 2)
            ' Both ends are converted back to pixels: the node by (center + position) * scale, the
            ' cursor by canvasMousePosition * scale, which returns roughly e.X and e.Y.
            e.Graphics.DrawLine(linkPen, (graph.settings.center.X + graph.node(selectedNode).position.X) * graph.settings.scale, (graph.settings.center.Y + graph.node(selectedNode).position.Y) * graph.settings.scale, canvasMousePosition.X * graph.settings.scale, canvasMousePosition.Y * graph.settings.scale)
            linkPen.Dispose()
            canvas.Cursor = Cursors.Cross
        Else
            canvas.Cursor = Cursors.Default
        End If

    End Sub

    Private Sub OrgTimer_Tick(sender As System.Object, e As System.EventArgs) Handles OrgTimer.Tick
        If graph IsNot Nothing Then
            ' One organize step per tick; the Speed menu items set the tick interval, and the
            ' check stops a tick from running before the graph exists.
            graph.organize(1)
        End If
        canvas.Invalidate()
    End Sub

    Private Sub PropertyGrid1_PropertyValueChanged(s As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrid1.PropertyValueChanged
        If selectedNode = -1 Then
            ' Only settings are shown when nothing is selected. A Background change must rebuild
            ' the image, because reloadBackgroundImage blends it with settings.color.
            Select Case e.ChangedItem.Label
                Case "Background"
                    canvas.BackColor = graph.settings.color
                    reloadBackgroundImage()
            End Select
        End If
        canvas.Invalidate()
    End Sub

    Private Sub MenuOrganizationAuto_Click(sender As Object, e As System.EventArgs) Handles MenuOrganizationAuto.Click
        ' Toggling Checked fires MenuOrganizationAuto_CheckedChanged, which starts or stops
        ' OrgTimer.
        MenuOrganizationAuto.Checked = Not MenuOrganizationAuto.Checked
    End Sub

    Private Sub MenuViewAxes_Click(sender As Object, e As System.EventArgs) Handles MenuViewAxes.Click
        MenuViewAxes.Checked = Not MenuViewAxes.Checked
        ' Axes and matrix exclude each other, and both use graph.axesCenter.
        MenuViewMatrix.Checked = False
        graph.axes = MenuViewAxes.Checked
        graph.axesCenter = MenuViewAxes.Checked
        canvas.Invalidate()
    End Sub

    Private Sub MenuViewMatrix_Click(sender As Object, e As System.EventArgs) Handles MenuViewMatrix.Click
        MenuViewMatrix.Checked = Not MenuViewMatrix.Checked
        MenuViewAxes.Checked = False
        graph.axes = False
        graph.axesCenter = MenuViewMatrix.Checked
        canvas.Invalidate()
    End Sub

    Private Sub MenuViewProperties_Click(sender As Object, e As System.EventArgs) Handles MenuViewProperties.Click
        MenuViewProperties.Checked = Not MenuViewProperties.Checked
        SplitContainer1.Panel1Collapsed = Not MenuViewProperties.Checked
    End Sub

    Private Sub canvas_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles canvas.MouseWheel
        ' Scale moves in steps of 0.05, from about 0.1 up to about 1. Scaling the center by 0.95
        ' or 1.05 keeps the view roughly in place. Example: center (100, 50) zoomed in becomes
        ' (95, 47.5) before conversion to Integer.
        If e.Delta > 0 AndAlso graph.settings.scale < 1 Then

            graph.settings.scale += 0.05
            graph.settings.center = New Point(graph.settings.center.X - graph.settings.center.X * 0.05, graph.settings.center.Y - graph.settings.center.Y * 0.05)
        ElseIf e.Delta <= 0 AndAlso graph.settings.scale > 0.1 Then
            graph.settings.scale -= 0.05
            graph.settings.center = New Point(graph.settings.center.X + graph.settings.center.X * 0.05, graph.settings.center.Y + graph.settings.center.Y * 0.05)
        End If
        canvas.Invalidate()
    End Sub

    Private Sub MenuOrganizationRandomize_Click(sender As Object, e As System.EventArgs) Handles MenuOrganizationRandomize.Click
        graph.randomizeNodes()
        canvas.Invalidate()
    End Sub

    Private Sub MenuOrganizationSpeedFast_Click(sender As Object, e As System.EventArgs) Handles MenuOrganizationSpeedFast.Click
        ' Setting Checked fires the matching CheckedChanged handler, which clears the other two
        ' speeds and sets the timer interval.
        MenuOrganizationSpeedFast.Checked = True
    End Sub

    Private Sub MenuOrganizationSpeedNormal_Click(sender As Object, e As System.EventArgs) Handles MenuOrganizationSpeedNormal.Click
        MenuOrganizationSpeedNormal.Checked = True
    End Sub

    Private Sub MenuOrganizationSpeedSlow_Click(sender As Object, e As System.EventArgs) Handles MenuOrganizationSpeedSlow.Click
        MenuOrganizationSpeedSlow.Checked = True
    End Sub

    Private Sub MenuOrganizationOrganize_Click(sender As Object, e As System.EventArgs) Handles MenuOrganizationOrganize.Click
        ' Runs the same routine the timer calls, with 100 in place of 1, in a single click.
        graph.organize(100)
        canvas.Invalidate()
    End Sub

    Private Sub MenuEditGravitationHorizontal_Click(sender As Object, e As System.EventArgs) Handles MenuEditGravitationHorizontal.Click
        ' The three gravitation items behave like radio buttons, and each one writes its choice
        ' into graph.settings.
        MenuEditGravitationNone.Checked = False
        MenuEditGravitationVertical.Checked = False
        MenuEditGravitationHorizontal.Checked = True
        graph.settings.gravitation = GraphLibrary.Graph.gravitationType.horizontal
        canvas.Invalidate()
    End Sub

    Private Sub MenuEditGravitationNone_Click(sender As Object, e As System.EventArgs) Handles MenuEditGravitationNone.Click
        MenuEditGravitationNone.Checked = True
        MenuEditGravitationVertical.Checked = False
        MenuEditGravitationHorizontal.Checked = False
        graph.settings.gravitation = GraphLibrary.Graph.gravitationType.none
        canvas.Invalidate()
    End Sub

    Private Sub MenuEditGravitationVertical_Click(sender As Object, e As System.EventArgs) Handles MenuEditGravitationVertical.Click
        MenuEditGravitationNone.Checked = False
        MenuEditGravitationVertical.Checked = True
        MenuEditGravitationHorizontal.Checked = False
        graph.settings.gravitation = GraphLibrary.Graph.gravitationType.vertical
        canvas.Invalidate()
    End Sub

    Private Sub ListView1_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyUp
        If e.KeyCode = Keys.Delete Then
            If ListView1.SelectedItems.Count > 0 Then
                ' The item Name is the "from-to" key set in loadEdges, split into the two node
                ' indexes that edgeRemove expects.
                Dim nameParts As String() = ListView1.SelectedItems.Item(0).Name.Split("-"c)
                If graph.edgeRemove(Convert.ToInt32(nameParts(0)), Convert.ToInt32(nameParts(1))) Then
                    canvas.Invalidate()
                    ' The list is rebuilt only when edgeRemove reports success.
                    loadEdges(selectedNode)
                End If
            End If
        End If
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            Dim nameParts As String() = ListView1.SelectedItems.Item(0).Name.Split("-"c)
            ' Uses the same "from-to" key to fetch the edge object that PropertyGrid2 edits.
            PropertyGrid2.SelectedObject = graph.edge(Convert.ToInt32(nameParts(0)), Convert.ToInt32(nameParts(1)))
        End If
    End Sub

    Private Sub PropertyGrid2_PropertyValueChanged(s As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrid2.PropertyValueChanged
        canvas.Invalidate()
    End Sub

    Private Sub PropertyGrid3_PropertyValueChanged(s As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrid3.PropertyValueChanged
        ' Rebuilding the tree picks up the class's new place or name. After a rename the new name
        ' is passed, so the tree reselects the same class.
        If e.ChangedItem.Label = "ClassStyle" Then
            loadClasses(TreeView1.SelectedNode.Name)
        ElseIf e.ChangedItem.Label = "Name" Then
            loadClasses(e.ChangedItem.Value)
        End If
        canvas.Invalidate()
    End Sub

    Private Sub TreeView1_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Tree node names are class names, so the selected node's name looks up the style class to
        ' edit.
        PropertyGrid3.SelectedObject = graph.styleClass(TreeView1.SelectedNode.Name)
    End Sub

    Private Sub loadGraph(path As String)
        Try
            ' Set before parsing, because reloadBackgroundImage resolves relative image paths
            ' against it.
            openedFile = path
            Dim readerSettings As New Xml.XmlReaderSettings()
            ' The reader refuses DTDs and resolves no external resources while the file is parsed.
            readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Using reader As Xml.XmlReader = Xml.XmlReader.Create(path, readerSettings)
                loadGraph(XElement.Load(reader))
            End Using
            MenuFileSave.Enabled = True
        Catch ex As Exception
            ' Any error from reading, parsing, graph.load or the background image shows its
            ' message and then ends the whole application.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Application.Exit()
        End Try
    End Sub

    Private Sub loadGraph(xml As XElement)
        ' Reset first, so an image from the previous file is dropped when the new file names none.
        imagePath = ""
        selectedNode = -1
        graph.load(xml, False)
        loadClasses()
        loadEdges()

        PropertyGrid1.SelectedObject = graph.settings
        canvas.BackColor = graph.settings.color

        ' Reads the editor element that saveGraph writes. Unknown names or values leave the menu
        ' state unchanged, and checking a speed item fires its CheckedChanged handler.
        For Each editor As XElement In xml.Elements("editor").Elements()
            Select Case editor.@name
                Case "image"
                    imagePath = editor.@value
                Case "auto"
                    MenuOrganizationAuto.Checked = (editor.@value = "true")
                Case "speed"
                    If editor.@value = "fast" Then
                        MenuOrganizationSpeedFast.Checked = True
                    ElseIf editor.@value = "slow" Then
                        MenuOrganizationSpeedSlow.Checked = True
                    ElseIf editor.@value = "normal" Then
                        MenuOrganizationSpeedNormal.Checked = True
                    End If
            End Select
        Next

        ' Must come after graph.load and the editor loop, since it needs both the file's
        ' background color and its image path.
        reloadBackgroundImage()
        canvas.Invalidate()
    End Sub

    Private Sub MenuFileNew_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileNew.Click
        selectedNode = -1
        ' Replaces the whole graph with a small starter graph, then applies the fixed defaults
        ' below.
        graph.loadByString("0-1")
        graph.settings.color = Color.Black
        graph.settings.distance = 200
        canvas.Invalidate()
        loadClasses()
        loadEdges()
        PropertyGrid1.SelectedObject = graph.settings
        canvas.BackColor = graph.settings.color
        reloadBackgroundImage()
        ' The new diagram has no file yet, so Save waits for the next Open.
        MenuFileSave.Enabled = False
    End Sub

    ''' <summary>
    ''' The chosen path is stored absolute, so reloadBackgroundImage uses it without joining it to
    ''' openedFile.
    ''' </summary>
    Private Sub MenuViewSetImage_Click(sender As System.Object, e As System.EventArgs) Handles MenuViewSetImage.Click
        Dim openDialog As New OpenFileDialog
        openDialog.InitialDirectory = Application.StartupPath & "\..\..\..\data\"
        openDialog.Filter = "PNG files (*.png)|*.png|JPG files (*.jpg)|*.jpg|All files (*.*)|*.*"
        openDialog.FilterIndex = 1
        openDialog.RestoreDirectory = True
        If openDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            imagePath = openDialog.FileName
            reloadBackgroundImage()
            canvas.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds canvasImage from imagePath, or drops it when the path is empty. A relative path is
    ''' joined to openedFile's folder. The image is faded by filling it with the background color at
    ''' alpha 255 - imageOpacity. The old image is disposed only after the new one is built, so a
    ''' load that throws leaves the previous image in place.
    ''' </summary>
    Private Sub reloadBackgroundImage()
        If imagePath = "" Then
            If canvasImage IsNot Nothing Then canvasImage.Dispose()
            canvasImage = Nothing
        Else
            Dim path As String = imagePath
            If Not IO.Path.IsPathRooted(path) Then
                path = IO.Path.Combine(IO.Path.GetDirectoryName(openedFile), imagePath)
            End If
            Dim newImage As Image = Image.FromFile(path)
            Dim newAlpha As Graphics = Graphics.FromImage(newImage)
            Dim newBack As Drawing.Color = Color.FromArgb(255 - imageOpacity, graph.settings.color)
            Using newBrush As New SolidBrush(newBack)
                newAlpha.FillRectangle(newBrush, 0, 0, newImage.Width, newImage.Height)
            End Using
            newAlpha.Dispose()
            If canvasImage IsNot Nothing Then canvasImage.Dispose()
            canvasImage = newImage
        End If


    End Sub

    Private Sub MenuFileSave_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileSave.Click
        ' Enabled only after a successful loadGraph, so openedFile is then set.
        saveGraph(openedFile)
    End Sub

    Private Sub saveGraph(path As String)
        ' The graph's XML gets an editor element added that mirrors what loadGraph reads. Speed
        ' falls back to "normal" when neither fast nor slow is checked, and the image path is
        ' written exactly as stored.
        Dim xml As XElement = graph.getXML
        xml.Add(
            <editor>
                <setting name="auto" value=<%= If(MenuOrganizationAuto.Checked, "true", "false") %>/>
                <setting name="speed" value=<%= If(MenuOrganizationSpeedFast.Checked, "fast", If(MenuOrganizationSpeedSlow.Checked, "slow", "normal")) %>/>
                <setting name="image" value=<%= imagePath %>/>
            </editor>)
        Try
            xml.Save(path)
        Catch ex As Exception
            ' A failed save only shows the message, and the editor state is left as it was.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub MenuFileOpen_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileOpen.Click
        Dim openDialog As New OpenFileDialog
        openDialog.InitialDirectory = Application.StartupPath & "\..\..\..\data\"
        openDialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        openDialog.FilterIndex = 1
        openDialog.RestoreDirectory = True
        If openDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            loadGraph(openDialog.FileName)
        End If
    End Sub

    Private Sub MenuOrganizationAuto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuOrganizationAuto.CheckedChanged
        ' OrgTimer runs exactly while the Auto item is checked, whether it was set by a click or
        ' by loadGraph.
        OrgTimer.Enabled = MenuOrganizationAuto.Checked
    End Sub

    Private Sub MenuOrganizationSpeedSlow_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MenuOrganizationSpeedSlow.CheckedChanged
        If MenuOrganizationSpeedSlow.Checked Then
            MenuOrganizationSpeedNormal.Checked = False
            MenuOrganizationSpeedFast.Checked = False
            ' Each speed sets its own tick interval: slow 100 ms, normal 50 ms, fast 10 ms.
            OrgTimer.Interval = 100
        End If
    End Sub

    Private Sub MenuOrganizationSpeedNormal_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MenuOrganizationSpeedNormal.CheckedChanged
        If MenuOrganizationSpeedNormal.Checked Then
            MenuOrganizationSpeedSlow.Checked = False
            MenuOrganizationSpeedFast.Checked = False
            OrgTimer.Interval = 50
        End If
    End Sub

    Private Sub MenuOrganizationSpeedFast_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MenuOrganizationSpeedFast.CheckedChanged
        If MenuOrganizationSpeedFast.Checked Then
            MenuOrganizationSpeedSlow.Checked = False
            MenuOrganizationSpeedNormal.Checked = False
            OrgTimer.Interval = 10
        End If
    End Sub

    Private Sub MenuOrganizationCircle_Click(sender As System.Object, e As System.EventArgs) Handles MenuOrganizationCircle.Click
        graph.circleNodes(200)
        canvas.Invalidate()
    End Sub

    Private Sub MenuEditNewStyle_Click(sender As System.Object, e As System.EventArgs) Handles MenuEditNewStyle.Click
        Try
            ' Errors from creating the class are shown rather than thrown. On success the tree is
            ' rebuilt with the new class selected, and the third tab is shown.
            Dim className As String = InputBox("New style class name:", "New style class", "myClass")
            graph.styleClassCreate(className)
            loadClasses(className)
            TabControl1.SelectTab(2)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub MenuEditAutoScale_Click(sender As System.Object, e As System.EventArgs) Handles MenuEditAutoScale.Click
        ' Passes the canvas pixel size and 30 to the graph, which sets its own scale and center.
        graph.autoScale(canvas.Width, canvas.Height, 30)
        canvas.Invalidate()
    End Sub

    Private Sub MenuFileExit_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileExit.Click
        Application.Exit()
    End Sub

    Private Sub MenuFileSaveAs_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileSaveAs.Click
        Dim dialog As New SaveFileDialog
        dialog.InitialDirectory = Application.StartupPath & "\..\..\..\data\"
        dialog.Filter = "XML files (*.xml)|*.xml"
        dialog.FilterIndex = 1
        dialog.RestoreDirectory = True
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            saveGraph(dialog.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Shared by all five export menu items, which differ only in the file filter and the image
    ''' format.
    ''' </summary>
    Private Sub exportImageDialog(filter As String, format As System.Drawing.Imaging.ImageFormat)
        Dim dialog As New SaveFileDialog
        dialog.InitialDirectory = Application.StartupPath & "\..\..\..\data\"
        dialog.Filter = filter
        dialog.FilterIndex = 1
        dialog.RestoreDirectory = True
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            exportImage(dialog.FileName, format)
        End If
    End Sub

    Private Sub exportImage(path As String, format As System.Drawing.Imaging.ImageFormat)
        Try
            ' DrawToBitmap makes the canvas paint into the bitmap, so the file matches the screen,
            ' including any hover and selection rings drawn at scale 1.
            Using exportBitmap As New Bitmap(canvas.Width, canvas.Height)
                canvas.DrawToBitmap(exportBitmap, New Rectangle(0, 0, canvas.Width, canvas.Height))
                exportBitmap.Save(path, format)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub MenuFileExportPNG_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileExportPNG.Click
        exportImageDialog("PNG files (*.png)|*.png", System.Drawing.Imaging.ImageFormat.Png)
    End Sub

    Private Sub MenuFileExportJPEG_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileExportJPEG.Click
        exportImageDialog("JPEG files (*.jpg)|*.jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
    End Sub

    Private Sub MenuFileExportBMP_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileExportBMP.Click
        exportImageDialog("BMP files (*.bmp)|*.bmp", System.Drawing.Imaging.ImageFormat.Bmp)
    End Sub

    Private Sub MenuFileExportGIF_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileExportGIF.Click
        exportImageDialog("GIF files (*.gif)|*.gif", System.Drawing.Imaging.ImageFormat.Gif)
    End Sub

    Private Sub MenuFileExportTIFF_Click(sender As System.Object, e As System.EventArgs) Handles MenuFileExportTIFF.Click
        exportImageDialog("TIFF files (*.tiff)|*.tiff", System.Drawing.Imaging.ImageFormat.Tiff)
    End Sub


End Class
