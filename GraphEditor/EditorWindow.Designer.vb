<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.canvas = New System.Windows.Forms.PictureBox()
        Me.OrgTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabMain = New System.Windows.Forms.TabPage()
        Me.TabEdges = New System.Windows.Forms.TabPage()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnFrom = New System.Windows.Forms.ColumnHeader()
        Me.ColumnType = New System.Windows.Forms.ColumnHeader()
        Me.ColumnTo = New System.Windows.Forms.ColumnHeader()
        Me.PropertyGrid2 = New System.Windows.Forms.PropertyGrid()
        Me.TabClasses = New System.Windows.Forms.TabPage()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.PropertyGrid3 = New System.Windows.Forms.PropertyGrid()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFileExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileExportBMP = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileExportGIF = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileExportJPEG = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileExportPNG = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileExportTIFF = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEditGravitation = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEditGravitationNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEditGravitationVertical = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEditGravitationHorizontal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuEditNewStyle = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuEditAutoScale = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganization = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganizationAuto = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganizationSpeed = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganizationSpeedSlow = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganizationSpeedNormal = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganizationSpeedFast = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuOrganizationOrganize = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuOrganizationRandomize = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrganizationCircle = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuViewAxes = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuViewMatrix = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuViewProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuViewSetImage = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.canvas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabMain.SuspendLayout()
        Me.TabEdges.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.TabClasses.SuspendLayout()
        Me.SplitContainer4.Panel1.SuspendLayout()
        Me.SplitContainer4.Panel2.SuspendLayout()
        Me.SplitContainer4.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'canvas
        '
        Me.canvas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.canvas.Location = New System.Drawing.Point(0, 0)
        Me.canvas.Name = "canvas"
        Me.canvas.Size = New System.Drawing.Size(554, 399)
        Me.canvas.TabIndex = 0
        Me.canvas.TabStop = False
        '
        'OrgTimer
        '
        Me.OrgTimer.Interval = 50
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid1.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(160, 253)
        Me.PropertyGrid1.TabIndex = 4
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.canvas)
        Me.SplitContainer1.Size = New System.Drawing.Size(732, 399)
        Me.SplitContainer1.SplitterDistance = 174
        Me.SplitContainer1.TabIndex = 5
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TabControl1)
        Me.SplitContainer2.Size = New System.Drawing.Size(174, 399)
        Me.SplitContainer2.SplitterDistance = 110
        Me.SplitContainer2.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabMain)
        Me.TabControl1.Controls.Add(Me.TabEdges)
        Me.TabControl1.Controls.Add(Me.TabClasses)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(174, 285)
        Me.TabControl1.TabIndex = 1
        '
        'TabMain
        '
        Me.TabMain.Controls.Add(Me.PropertyGrid1)
        Me.TabMain.Location = New System.Drawing.Point(4, 22)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMain.Size = New System.Drawing.Size(166, 259)
        Me.TabMain.TabIndex = 0
        Me.TabMain.Text = "Main"
        Me.TabMain.UseVisualStyleBackColor = True
        '
        'TabEdges
        '
        Me.TabEdges.Controls.Add(Me.SplitContainer3)
        Me.TabEdges.Location = New System.Drawing.Point(4, 22)
        Me.TabEdges.Name = "TabEdges"
        Me.TabEdges.Padding = New System.Windows.Forms.Padding(3)
        Me.TabEdges.Size = New System.Drawing.Size(166, 259)
        Me.TabEdges.TabIndex = 1
        Me.TabEdges.Text = "Edges"
        Me.TabEdges.UseVisualStyleBackColor = True
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.ListView1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.PropertyGrid2)
        Me.SplitContainer3.Size = New System.Drawing.Size(160, 253)
        Me.SplitContainer3.SplitterDistance = 100
        Me.SplitContainer3.TabIndex = 0
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnFrom, Me.ColumnType, Me.ColumnTo})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(160, 100)
        Me.ListView1.TabIndex = 5
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnFrom
        '
        Me.ColumnFrom.Text = "From"
        Me.ColumnFrom.Width = 55
        '
        'ColumnType
        '
        Me.ColumnType.Text = "Type"
        Me.ColumnType.Width = 40
        '
        'ColumnTo
        '
        Me.ColumnTo.Text = "To"
        Me.ColumnTo.Width = 55
        '
        'PropertyGrid2
        '
        Me.PropertyGrid2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid2.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGrid2.Name = "PropertyGrid2"
        Me.PropertyGrid2.Size = New System.Drawing.Size(160, 149)
        Me.PropertyGrid2.TabIndex = 0
        '
        'TabClasses
        '
        Me.TabClasses.Controls.Add(Me.SplitContainer4)
        Me.TabClasses.Location = New System.Drawing.Point(4, 22)
        Me.TabClasses.Name = "TabClasses"
        Me.TabClasses.Padding = New System.Windows.Forms.Padding(3)
        Me.TabClasses.Size = New System.Drawing.Size(166, 259)
        Me.TabClasses.TabIndex = 2
        Me.TabClasses.Text = "Classes"
        Me.TabClasses.UseVisualStyleBackColor = True
        '
        'SplitContainer4
        '
        Me.SplitContainer4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer4.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer4.Name = "SplitContainer4"
        Me.SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer4.Panel1
        '
        Me.SplitContainer4.Panel1.Controls.Add(Me.TreeView1)
        '
        'SplitContainer4.Panel2
        '
        Me.SplitContainer4.Panel2.Controls.Add(Me.PropertyGrid3)
        Me.SplitContainer4.Size = New System.Drawing.Size(160, 253)
        Me.SplitContainer4.SplitterDistance = 97
        Me.SplitContainer4.TabIndex = 0
        '
        'TreeView1
        '
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(160, 97)
        Me.TreeView1.TabIndex = 1
        '
        'PropertyGrid3
        '
        Me.PropertyGrid3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid3.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGrid3.Name = "PropertyGrid3"
        Me.PropertyGrid3.Size = New System.Drawing.Size(160, 152)
        Me.PropertyGrid3.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.MenuEdit, Me.MenuOrganization, Me.ViewToolStripMenuItem})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MenuStrip1.Size = New System.Drawing.Size(732, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFileNew, Me.ToolStripSeparator10, Me.MenuFileOpen, Me.MenuFileSave, Me.MenuFileSaveAs, Me.ToolStripSeparator11, Me.MenuFileExport, Me.ToolStripSeparator9, Me.MenuFileExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'MenuFileNew
        '
        Me.MenuFileNew.Name = "MenuFileNew"
        Me.MenuFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.MenuFileNew.Size = New System.Drawing.Size(192, 22)
        Me.MenuFileNew.Text = "&New"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(189, 6)
        '
        'MenuFileOpen
        '
        Me.MenuFileOpen.Name = "MenuFileOpen"
        Me.MenuFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.MenuFileOpen.Size = New System.Drawing.Size(192, 22)
        Me.MenuFileOpen.Text = "&Open"
        '
        'MenuFileSave
        '
        Me.MenuFileSave.Enabled = False
        Me.MenuFileSave.Name = "MenuFileSave"
        Me.MenuFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuFileSave.Size = New System.Drawing.Size(192, 22)
        Me.MenuFileSave.Text = "Save"
        '
        'MenuFileSaveAs
        '
        Me.MenuFileSaveAs.Name = "MenuFileSaveAs"
        Me.MenuFileSaveAs.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuFileSaveAs.Size = New System.Drawing.Size(192, 22)
        Me.MenuFileSaveAs.Text = "Save As"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(189, 6)
        '
        'MenuFileExport
        '
        Me.MenuFileExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFileExportBMP, Me.MenuFileExportGIF, Me.MenuFileExportJPEG, Me.MenuFileExportPNG, Me.MenuFileExportTIFF})
        Me.MenuFileExport.Name = "MenuFileExport"
        Me.MenuFileExport.Size = New System.Drawing.Size(192, 22)
        Me.MenuFileExport.Text = "Export"
        '
        'MenuFileExportBMP
        '
        Me.MenuFileExportBMP.Name = "MenuFileExportBMP"
        Me.MenuFileExportBMP.Size = New System.Drawing.Size(109, 22)
        Me.MenuFileExportBMP.Text = "BMP"
        '
        'MenuFileExportGIF
        '
        Me.MenuFileExportGIF.Name = "MenuFileExportGIF"
        Me.MenuFileExportGIF.Size = New System.Drawing.Size(109, 22)
        Me.MenuFileExportGIF.Text = "GIF"
        '
        'MenuFileExportJPEG
        '
        Me.MenuFileExportJPEG.Name = "MenuFileExportJPEG"
        Me.MenuFileExportJPEG.Size = New System.Drawing.Size(109, 22)
        Me.MenuFileExportJPEG.Text = "JPEG"
        '
        'MenuFileExportPNG
        '
        Me.MenuFileExportPNG.Name = "MenuFileExportPNG"
        Me.MenuFileExportPNG.Size = New System.Drawing.Size(109, 22)
        Me.MenuFileExportPNG.Text = "PNG"
        '
        'MenuFileExportTIFF
        '
        Me.MenuFileExportTIFF.Name = "MenuFileExportTIFF"
        Me.MenuFileExportTIFF.Size = New System.Drawing.Size(109, 22)
        Me.MenuFileExportTIFF.Text = "TIFF"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(189, 6)
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Name = "MenuFileExit"
        Me.MenuFileExit.Size = New System.Drawing.Size(192, 22)
        Me.MenuFileExit.Text = "Exit"
        '
        'MenuEdit
        '
        Me.MenuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuEditGravitation, Me.ToolStripSeparator6, Me.MenuEditNewStyle, Me.ToolStripSeparator8, Me.MenuEditAutoScale})
        Me.MenuEdit.Name = "MenuEdit"
        Me.MenuEdit.Size = New System.Drawing.Size(37, 20)
        Me.MenuEdit.Text = "&Edit"
        '
        'MenuEditGravitation
        '
        Me.MenuEditGravitation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuEditGravitationNone, Me.MenuEditGravitationVertical, Me.MenuEditGravitationHorizontal, Me.ToolStripSeparator7})
        Me.MenuEditGravitation.Name = "MenuEditGravitation"
        Me.MenuEditGravitation.Size = New System.Drawing.Size(138, 22)
        Me.MenuEditGravitation.Text = "Gravitation"
        '
        'MenuEditGravitationNone
        '
        Me.MenuEditGravitationNone.Checked = True
        Me.MenuEditGravitationNone.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MenuEditGravitationNone.Name = "MenuEditGravitationNone"
        Me.MenuEditGravitationNone.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.MenuEditGravitationNone.Size = New System.Drawing.Size(168, 22)
        Me.MenuEditGravitationNone.Text = "None"
        '
        'MenuEditGravitationVertical
        '
        Me.MenuEditGravitationVertical.Name = "MenuEditGravitationVertical"
        Me.MenuEditGravitationVertical.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.MenuEditGravitationVertical.Size = New System.Drawing.Size(168, 22)
        Me.MenuEditGravitationVertical.Text = "Vertical"
        '
        'MenuEditGravitationHorizontal
        '
        Me.MenuEditGravitationHorizontal.Name = "MenuEditGravitationHorizontal"
        Me.MenuEditGravitationHorizontal.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.MenuEditGravitationHorizontal.Size = New System.Drawing.Size(168, 22)
        Me.MenuEditGravitationHorizontal.Text = "Horizontal"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(165, 6)
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(135, 6)
        '
        'MenuEditNewStyle
        '
        Me.MenuEditNewStyle.Name = "MenuEditNewStyle"
        Me.MenuEditNewStyle.Size = New System.Drawing.Size(138, 22)
        Me.MenuEditNewStyle.Text = "New style"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(135, 6)
        '
        'MenuEditAutoScale
        '
        Me.MenuEditAutoScale.Name = "MenuEditAutoScale"
        Me.MenuEditAutoScale.Size = New System.Drawing.Size(138, 22)
        Me.MenuEditAutoScale.Text = "Auto scale"
        '
        'MenuOrganization
        '
        Me.MenuOrganization.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOrganizationAuto, Me.MenuOrganizationSpeed, Me.ToolStripSeparator3, Me.MenuOrganizationOrganize, Me.ToolStripSeparator2, Me.MenuOrganizationRandomize, Me.MenuOrganizationCircle})
        Me.MenuOrganization.Name = "MenuOrganization"
        Me.MenuOrganization.Size = New System.Drawing.Size(80, 20)
        Me.MenuOrganization.Text = "Organization"
        '
        'MenuOrganizationAuto
        '
        Me.MenuOrganizationAuto.Name = "MenuOrganizationAuto"
        Me.MenuOrganizationAuto.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.MenuOrganizationAuto.Size = New System.Drawing.Size(187, 22)
        Me.MenuOrganizationAuto.Text = "Auto"
        '
        'MenuOrganizationSpeed
        '
        Me.MenuOrganizationSpeed.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOrganizationSpeedSlow, Me.MenuOrganizationSpeedNormal, Me.MenuOrganizationSpeedFast})
        Me.MenuOrganizationSpeed.Name = "MenuOrganizationSpeed"
        Me.MenuOrganizationSpeed.Size = New System.Drawing.Size(187, 22)
        Me.MenuOrganizationSpeed.Text = "Speed"
        '
        'MenuOrganizationSpeedSlow
        '
        Me.MenuOrganizationSpeedSlow.Name = "MenuOrganizationSpeedSlow"
        Me.MenuOrganizationSpeedSlow.Size = New System.Drawing.Size(118, 22)
        Me.MenuOrganizationSpeedSlow.Text = "Slow"
        '
        'MenuOrganizationSpeedNormal
        '
        Me.MenuOrganizationSpeedNormal.Checked = True
        Me.MenuOrganizationSpeedNormal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MenuOrganizationSpeedNormal.Name = "MenuOrganizationSpeedNormal"
        Me.MenuOrganizationSpeedNormal.Size = New System.Drawing.Size(118, 22)
        Me.MenuOrganizationSpeedNormal.Text = "Normal"
        '
        'MenuOrganizationSpeedFast
        '
        Me.MenuOrganizationSpeedFast.Name = "MenuOrganizationSpeedFast"
        Me.MenuOrganizationSpeedFast.Size = New System.Drawing.Size(118, 22)
        Me.MenuOrganizationSpeedFast.Text = "Fast"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(184, 6)
        '
        'MenuOrganizationOrganize
        '
        Me.MenuOrganizationOrganize.Name = "MenuOrganizationOrganize"
        Me.MenuOrganizationOrganize.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.MenuOrganizationOrganize.Size = New System.Drawing.Size(187, 22)
        Me.MenuOrganizationOrganize.Text = "Organize now"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(184, 6)
        '
        'MenuOrganizationRandomize
        '
        Me.MenuOrganizationRandomize.Name = "MenuOrganizationRandomize"
        Me.MenuOrganizationRandomize.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.MenuOrganizationRandomize.Size = New System.Drawing.Size(187, 22)
        Me.MenuOrganizationRandomize.Text = "Randomize"
        '
        'MenuOrganizationCircle
        '
        Me.MenuOrganizationCircle.Name = "MenuOrganizationCircle"
        Me.MenuOrganizationCircle.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.MenuOrganizationCircle.Size = New System.Drawing.Size(187, 22)
        Me.MenuOrganizationCircle.Text = "Circle"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuViewAxes, Me.MenuViewMatrix, Me.ToolStripSeparator1, Me.MenuViewProperties, Me.ToolStripSeparator5, Me.MenuViewSetImage})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'MenuViewAxes
        '
        Me.MenuViewAxes.Name = "MenuViewAxes"
        Me.MenuViewAxes.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.MenuViewAxes.Size = New System.Drawing.Size(172, 22)
        Me.MenuViewAxes.Text = "Axes"
        '
        'MenuViewMatrix
        '
        Me.MenuViewMatrix.Name = "MenuViewMatrix"
        Me.MenuViewMatrix.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.MenuViewMatrix.Size = New System.Drawing.Size(172, 22)
        Me.MenuViewMatrix.Text = "Matrix"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(169, 6)
        '
        'MenuViewProperties
        '
        Me.MenuViewProperties.Checked = True
        Me.MenuViewProperties.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MenuViewProperties.Name = "MenuViewProperties"
        Me.MenuViewProperties.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.MenuViewProperties.Size = New System.Drawing.Size(172, 22)
        Me.MenuViewProperties.Text = "Properties"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(169, 6)
        '
        'MenuViewSetImage
        '
        Me.MenuViewSetImage.Name = "MenuViewSetImage"
        Me.MenuViewSetImage.Size = New System.Drawing.Size(172, 22)
        Me.MenuViewSetImage.Text = "Background image"
        '
        'EditorWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(732, 423)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "EditorWindow"
        Me.Text = "GraphEditor"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.canvas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabMain.ResumeLayout(False)
        Me.TabEdges.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.TabClasses.ResumeLayout(False)
        Me.SplitContainer4.Panel1.ResumeLayout(False)
        Me.SplitContainer4.Panel2.ResumeLayout(False)
        Me.SplitContainer4.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents canvas As PictureBox
    Friend WithEvents OrgTimer As Timer
    Friend WithEvents PropertyGrid1 As PropertyGrid
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MenuFileOpen As ToolStripMenuItem
    Friend WithEvents MenuFileSave As ToolStripMenuItem
    Friend WithEvents MenuFileExit As ToolStripMenuItem
    Friend WithEvents MenuOrganization As ToolStripMenuItem
    Friend WithEvents MenuOrganizationAuto As ToolStripMenuItem
    Friend WithEvents MenuOrganizationSpeed As ToolStripMenuItem
    Friend WithEvents MenuOrganizationSpeedSlow As ToolStripMenuItem
    Friend WithEvents MenuOrganizationSpeedNormal As ToolStripMenuItem
    Friend WithEvents MenuOrganizationSpeedFast As ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MenuViewAxes As ToolStripMenuItem
    Friend WithEvents MenuViewMatrix As ToolStripMenuItem
    Friend WithEvents MenuViewProperties As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents MenuOrganizationRandomize As ToolStripMenuItem
    Friend WithEvents MenuOrganizationOrganize As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents MenuEdit As ToolStripMenuItem
    Friend WithEvents MenuEditGravitation As ToolStripMenuItem
    Friend WithEvents MenuEditGravitationNone As ToolStripMenuItem
    Friend WithEvents MenuEditGravitationVertical As ToolStripMenuItem
    Friend WithEvents MenuEditGravitationHorizontal As ToolStripMenuItem
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabMain As TabPage
    Friend WithEvents TabEdges As TabPage
    Friend WithEvents TabClasses As TabPage
    Friend WithEvents ListView1 As ListView
    Friend WithEvents ColumnFrom As ColumnHeader
    Friend WithEvents ColumnType As ColumnHeader
    Friend WithEvents ColumnTo As ColumnHeader
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents PropertyGrid2 As PropertyGrid
    Friend WithEvents SplitContainer4 As SplitContainer
    Friend WithEvents PropertyGrid3 As PropertyGrid
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents MenuFileNew As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents MenuViewSetImage As ToolStripMenuItem
    Friend WithEvents MenuOrganizationCircle As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents MenuEditNewStyle As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents MenuEditAutoScale As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents MenuFileSaveAs As ToolStripMenuItem
    Friend WithEvents MenuFileExport As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents MenuFileExportPNG As ToolStripMenuItem
    Friend WithEvents MenuFileExportJPEG As ToolStripMenuItem
    Friend WithEvents MenuFileExportBMP As ToolStripMenuItem
    Friend WithEvents MenuFileExportGIF As ToolStripMenuItem
    Friend WithEvents MenuFileExportTIFF As ToolStripMenuItem
End Class
