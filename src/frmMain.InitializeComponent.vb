Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.OpenMapImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearMapImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.LoadTracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReplaceTracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearTracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ExportImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EntireMapArea100PercentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VisibleMapArea100PercentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EntireMapAreaCurrentZoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VisibleMapAreaCurrentZoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowTrackListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UncheckedTracksVisibleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UncheckedTracksClickableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ConsiderHighlightedTrackToBeCheckedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.CheckAllTracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UncheckAllTracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReassignTrackColorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DisplaySettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MeasuringToolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OnlineHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DonateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.FileAssociationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OGPSFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GPXFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TCXFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutOGPSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomFactorToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.picMain = New System.Windows.Forms.PictureBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.HScrollBar2 = New System.Windows.Forms.HScrollBar
        Me.VScrollBar2 = New System.Windows.Forms.VScrollBar
        Me.picGraph = New System.Windows.Forms.PictureBox
        Me.MenuStrip2 = New System.Windows.Forms.MenuStrip
        Me.cboGraphTrack = New System.Windows.Forms.ToolStripComboBox
        Me.cboGraphType = New System.Windows.Forms.ToolStripComboBox
        Me.cboGraphMeasurement = New System.Windows.Forms.ToolStripComboBox
        Me.cboGraphZoomHorizontal = New System.Windows.Forms.ToolStripComboBox
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabCalibration = New System.Windows.Forms.TabPage
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.txtCalibrationInformation = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.chkUseThisPoint = New System.Windows.Forms.CheckBox
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtLongitude = New System.Windows.Forms.TextBox
        Me.txtLatitude = New System.Windows.Forms.TextBox
        Me.txtPointName = New System.Windows.Forms.TextBox
        Me.txtY = New System.Windows.Forms.TextBox
        Me.txtX = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabCircles = New System.Windows.Forms.TabPage
        Me.btnExportWaypoints = New System.Windows.Forms.Button
        Me.btnImportWaypoints = New System.Windows.Forms.Button
        Me.btnClearCircles = New System.Windows.Forms.Button
        Me.lblNumberOfCircles = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.tabPlayback = New System.Windows.Forms.TabPage
        Me.cboPlaybackSpeed = New System.Windows.Forms.ComboBox
        Me.lblDate = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkMassStart = New System.Windows.Forms.CheckBox
        Me.lblTimeOfDay = New System.Windows.Forms.Label
        Me.lblCourseTime = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnPlayPause = New System.Windows.Forms.Button
        Me.btnSlower = New System.Windows.Forms.Button
        Me.btnFaster = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.tbrPlayback = New System.Windows.Forms.TrackBar
        Me.tabTrack = New System.Windows.Forms.TabPage
        Me.chkShowGraph = New System.Windows.Forms.CheckBox
        Me.chkSampleSpeedAtPoints = New System.Windows.Forms.CheckBox
        Me.txtTrackInformation = New System.Windows.Forms.TextBox
        Me.radHeartRate = New System.Windows.Forms.RadioButton
        Me.radElevation = New System.Windows.Forms.RadioButton
        Me.radSpeed = New System.Windows.Forms.RadioButton
        Me.radSingleColor = New System.Windows.Forms.RadioButton
        Me.Label18 = New System.Windows.Forms.Label
        Me.lstTracks = New System.Windows.Forms.TreeView
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog
        Me.dlgOpenMapImage = New System.Windows.Forms.OpenFileDialog
        Me.dlgLoadTracks = New System.Windows.Forms.OpenFileDialog
        Me.dlgExportImage = New System.Windows.Forms.SaveFileDialog
        Me.dlgImportWaypoints = New System.Windows.Forms.OpenFileDialog
        Me.dlgExportWaypoints = New System.Windows.Forms.SaveFileDialog
        Me.tmrPlayback = New System.Windows.Forms.Timer(Me.components)
        Me.TrackContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TrackMoveUpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrackMoveDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrackChangeColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrackDeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrackRenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrackViewOnMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip2.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabCalibration.SuspendLayout()
        Me.tabCircles.SuspendLayout()
        Me.tabPlayback.SuspendLayout()
        CType(Me.tbrPlayback, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabTrack.SuspendLayout()
        Me.TrackContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.ViewToolStripMenuItem, Me.HelpToolStripMenuItem, Me.ZoomFactorToolStripComboBox})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(832, 25)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewMenuItem, Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripSeparator1, Me.OpenMapImageToolStripMenuItem, Me.ClearMapImageToolStripMenuItem, Me.ToolStripSeparator2, Me.LoadTracksToolStripMenuItem, Me.ReplaceTracksToolStripMenuItem, Me.ClearTracksToolStripMenuItem, Me.ToolStripSeparator3, Me.ExportImageToolStripMenuItem, Me.ToolStripSeparator4, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 21)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewMenuItem
        '
        Me.NewMenuItem.Name = "NewMenuItem"
        Me.NewMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.NewMenuItem.Text = "&New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.OpenToolStripMenuItem.Text = "&Open..."
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(176, 6)
        '
        'OpenMapImageToolStripMenuItem
        '
        Me.OpenMapImageToolStripMenuItem.Name = "OpenMapImageToolStripMenuItem"
        Me.OpenMapImageToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.OpenMapImageToolStripMenuItem.Text = "Open &Map Image..."
        '
        'ClearMapImageToolStripMenuItem
        '
        Me.ClearMapImageToolStripMenuItem.Name = "ClearMapImageToolStripMenuItem"
        Me.ClearMapImageToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ClearMapImageToolStripMenuItem.Text = "Clear M&ap Image..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(176, 6)
        '
        'LoadTracksToolStripMenuItem
        '
        Me.LoadTracksToolStripMenuItem.Name = "LoadTracksToolStripMenuItem"
        Me.LoadTracksToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.LoadTracksToolStripMenuItem.Text = "&Load Tracks..."
        '
        'ReplaceTracksToolStripMenuItem
        '
        Me.ReplaceTracksToolStripMenuItem.Name = "ReplaceTracksToolStripMenuItem"
        Me.ReplaceTracksToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ReplaceTracksToolStripMenuItem.Text = "&Replace Tracks..."
        '
        'ClearTracksToolStripMenuItem
        '
        Me.ClearTracksToolStripMenuItem.Name = "ClearTracksToolStripMenuItem"
        Me.ClearTracksToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ClearTracksToolStripMenuItem.Text = "&Clear Tracks..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(176, 6)
        '
        'ExportImageToolStripMenuItem
        '
        Me.ExportImageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EntireMapArea100PercentToolStripMenuItem, Me.VisibleMapArea100PercentToolStripMenuItem, Me.EntireMapAreaCurrentZoomToolStripMenuItem, Me.VisibleMapAreaCurrentZoomToolStripMenuItem})
        Me.ExportImageToolStripMenuItem.Name = "ExportImageToolStripMenuItem"
        Me.ExportImageToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ExportImageToolStripMenuItem.Text = "&Export Image"
        '
        'EntireMapArea100PercentToolStripMenuItem
        '
        Me.EntireMapArea100PercentToolStripMenuItem.Name = "EntireMapArea100PercentToolStripMenuItem"
        Me.EntireMapArea100PercentToolStripMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.EntireMapArea100PercentToolStripMenuItem.Text = "&Entire Map Area, 100%..."
        '
        'VisibleMapArea100PercentToolStripMenuItem
        '
        Me.VisibleMapArea100PercentToolStripMenuItem.Name = "VisibleMapArea100PercentToolStripMenuItem"
        Me.VisibleMapArea100PercentToolStripMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.VisibleMapArea100PercentToolStripMenuItem.Text = "&Visible Map Area, 100%..."
        '
        'EntireMapAreaCurrentZoomToolStripMenuItem
        '
        Me.EntireMapAreaCurrentZoomToolStripMenuItem.Name = "EntireMapAreaCurrentZoomToolStripMenuItem"
        Me.EntireMapAreaCurrentZoomToolStripMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.EntireMapAreaCurrentZoomToolStripMenuItem.Text = "E&ntire Map Area, Current Zoom..."
        '
        'VisibleMapAreaCurrentZoomToolStripMenuItem
        '
        Me.VisibleMapAreaCurrentZoomToolStripMenuItem.Name = "VisibleMapAreaCurrentZoomToolStripMenuItem"
        Me.VisibleMapAreaCurrentZoomToolStripMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.VisibleMapAreaCurrentZoomToolStripMenuItem.Text = "V&isible Map Area, Current Zoom..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(176, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowTrackListToolStripMenuItem, Me.UncheckedTracksVisibleToolStripMenuItem, Me.UncheckedTracksClickableToolStripMenuItem, Me.ConsiderHighlightedTrackToBeCheckedToolStripMenuItem, Me.ToolStripMenuItem2, Me.CheckAllTracksToolStripMenuItem, Me.UncheckAllTracksToolStripMenuItem, Me.ReassignTrackColorsToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(56, 21)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'ShowTrackListToolStripMenuItem
        '
        Me.ShowTrackListToolStripMenuItem.Checked = True
        Me.ShowTrackListToolStripMenuItem.CheckOnClick = True
        Me.ShowTrackListToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowTrackListToolStripMenuItem.Name = "ShowTrackListToolStripMenuItem"
        Me.ShowTrackListToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.ShowTrackListToolStripMenuItem.Text = "Show Track &List"
        '
        'UncheckedTracksVisibleToolStripMenuItem
        '
        Me.UncheckedTracksVisibleToolStripMenuItem.Checked = True
        Me.UncheckedTracksVisibleToolStripMenuItem.CheckOnClick = True
        Me.UncheckedTracksVisibleToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UncheckedTracksVisibleToolStripMenuItem.Name = "UncheckedTracksVisibleToolStripMenuItem"
        Me.UncheckedTracksVisibleToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.UncheckedTracksVisibleToolStripMenuItem.Text = "Unchecked Tracks &Visible"
        '
        'UncheckedTracksClickableToolStripMenuItem
        '
        Me.UncheckedTracksClickableToolStripMenuItem.Checked = True
        Me.UncheckedTracksClickableToolStripMenuItem.CheckOnClick = True
        Me.UncheckedTracksClickableToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UncheckedTracksClickableToolStripMenuItem.Name = "UncheckedTracksClickableToolStripMenuItem"
        Me.UncheckedTracksClickableToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.UncheckedTracksClickableToolStripMenuItem.Text = "Unchecked Tracks &Clickable"
        '
        'ConsiderHighlightedTrackToBeCheckedToolStripMenuItem
        '
        Me.ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.CheckOnClick = True
        Me.ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.Name = "ConsiderHighlightedTrackToBeCheckedToolStripMenuItem"
        Me.ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.Text = "Consider &Highlighted Track to be Checked"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(281, 6)
        '
        'CheckAllTracksToolStripMenuItem
        '
        Me.CheckAllTracksToolStripMenuItem.Name = "CheckAllTracksToolStripMenuItem"
        Me.CheckAllTracksToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.CheckAllTracksToolStripMenuItem.Text = "Check &All Tracks"
        '
        'UncheckAllTracksToolStripMenuItem
        '
        Me.UncheckAllTracksToolStripMenuItem.Name = "UncheckAllTracksToolStripMenuItem"
        Me.UncheckAllTracksToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.UncheckAllTracksToolStripMenuItem.Text = "&Uncheck All Tracks"
        '
        'ReassignTrackColorsToolStripMenuItem
        '
        Me.ReassignTrackColorsToolStripMenuItem.Name = "ReassignTrackColorsToolStripMenuItem"
        Me.ReassignTrackColorsToolStripMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.ReassignTrackColorsToolStripMenuItem.Text = "&Reassign Track Colors..."
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisplaySettingsToolStripMenuItem, Me.MeasuringToolToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(41, 21)
        Me.ViewToolStripMenuItem.Text = "&View"
        '
        'DisplaySettingsToolStripMenuItem
        '
        Me.DisplaySettingsToolStripMenuItem.Name = "DisplaySettingsToolStripMenuItem"
        Me.DisplaySettingsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.DisplaySettingsToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.DisplaySettingsToolStripMenuItem.Text = "&Display Settings"
        '
        'MeasuringToolToolStripMenuItem
        '
        Me.MeasuringToolToolStripMenuItem.Name = "MeasuringToolToolStripMenuItem"
        Me.MeasuringToolToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.MeasuringToolToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.MeasuringToolToolStripMenuItem.Text = "&Measuring Tool"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlineHelpToolStripMenuItem, Me.CheckForUpdatesToolStripMenuItem, Me.DonateToolStripMenuItem, Me.ToolStripMenuItem1, Me.FileAssociationToolStripMenuItem, Me.ToolStripSeparator5, Me.AboutOGPSToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 21)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'OnlineHelpToolStripMenuItem
        '
        Me.OnlineHelpToolStripMenuItem.Name = "OnlineHelpToolStripMenuItem"
        Me.OnlineHelpToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.OnlineHelpToolStripMenuItem.Text = "Online &Help..."
        '
        'CheckForUpdatesToolStripMenuItem
        '
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check for &Updates..."
        '
        'DonateToolStripMenuItem
        '
        Me.DonateToolStripMenuItem.Name = "DonateToolStripMenuItem"
        Me.DonateToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.DonateToolStripMenuItem.Text = "&Donate..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(183, 6)
        '
        'FileAssociationToolStripMenuItem
        '
        Me.FileAssociationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OGPSFilesToolStripMenuItem, Me.GPXFilesToolStripMenuItem, Me.TCXFilesToolStripMenuItem})
        Me.FileAssociationToolStripMenuItem.Name = "FileAssociationToolStripMenuItem"
        Me.FileAssociationToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.FileAssociationToolStripMenuItem.Text = "&File Association"
        '
        'OGPSFilesToolStripMenuItem
        '
        Me.OGPSFilesToolStripMenuItem.Name = "OGPSFilesToolStripMenuItem"
        Me.OGPSFilesToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.OGPSFilesToolStripMenuItem.Text = "&OGPS Files..."
        '
        'GPXFilesToolStripMenuItem
        '
        Me.GPXFilesToolStripMenuItem.Name = "GPXFilesToolStripMenuItem"
        Me.GPXFilesToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.GPXFilesToolStripMenuItem.Text = "&GPX Files..."
        '
        'TCXFilesToolStripMenuItem
        '
        Me.TCXFilesToolStripMenuItem.Name = "TCXFilesToolStripMenuItem"
        Me.TCXFilesToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.TCXFilesToolStripMenuItem.Text = "&TCX Files..."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(183, 6)
        '
        'AboutOGPSToolStripMenuItem
        '
        Me.AboutOGPSToolStripMenuItem.Name = "AboutOGPSToolStripMenuItem"
        Me.AboutOGPSToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.AboutOGPSToolStripMenuItem.Text = "&About OGPS..."
        '
        'ZoomFactorToolStripComboBox
        '
        Me.ZoomFactorToolStripComboBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ZoomFactorToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ZoomFactorToolStripComboBox.Items.AddRange(New Object() {"10%", "15%", "20%", "25%", "33%", "50%", "75%", "100%", "150%", "200%", "300%", "400%", "500%", "750%", "1000%", "1500%", "2000%", "3000%", "4000%", "5000%", "7500%", "10000%"})
        Me.ZoomFactorToolStripComboBox.MaxDropDownItems = 24
        Me.ZoomFactorToolStripComboBox.Name = "ZoomFactorToolStripComboBox"
        Me.ZoomFactorToolStripComboBox.Size = New System.Drawing.Size(121, 21)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer1.Size = New System.Drawing.Size(832, 579)
        Me.SplitContainer1.SplitterDistance = 634
        Me.SplitContainer1.TabIndex = 0
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.Panel2)
        Me.SplitContainer2.Panel2.Controls.Add(Me.MenuStrip2)
        Me.SplitContainer2.Panel2MinSize = 24
        Me.SplitContainer2.Size = New System.Drawing.Size(634, 579)
        Me.SplitContainer2.SplitterDistance = 400
        Me.SplitContainer2.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.HScrollBar1)
        Me.Panel1.Controls.Add(Me.VScrollBar1)
        Me.Panel1.Controls.Add(Me.picMain)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(634, 400)
        Me.Panel1.TabIndex = 15
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 380)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(614, 16)
        Me.HScrollBar1.TabIndex = 7
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(614, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(16, 380)
        Me.VScrollBar1.TabIndex = 6
        '
        'picMain
        '
        Me.picMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picMain.Location = New System.Drawing.Point(0, 0)
        Me.picMain.Margin = New System.Windows.Forms.Padding(0)
        Me.picMain.MinimumSize = New System.Drawing.Size(1, 1)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(614, 380)
        Me.picMain.TabIndex = 5
        Me.picMain.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.HScrollBar2)
        Me.Panel2.Controls.Add(Me.VScrollBar2)
        Me.Panel2.Controls.Add(Me.picGraph)
        Me.Panel2.Location = New System.Drawing.Point(0, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(634, 151)
        Me.Panel2.TabIndex = 16
        '
        'HScrollBar2
        '
        Me.HScrollBar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar2.Location = New System.Drawing.Point(0, 131)
        Me.HScrollBar2.Name = "HScrollBar2"
        Me.HScrollBar2.Size = New System.Drawing.Size(614, 16)
        Me.HScrollBar2.TabIndex = 7
        '
        'VScrollBar2
        '
        Me.VScrollBar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar2.Location = New System.Drawing.Point(614, 0)
        Me.VScrollBar2.Name = "VScrollBar2"
        Me.VScrollBar2.Size = New System.Drawing.Size(16, 131)
        Me.VScrollBar2.TabIndex = 6
        '
        'picGraph
        '
        Me.picGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picGraph.Location = New System.Drawing.Point(0, 0)
        Me.picGraph.Margin = New System.Windows.Forms.Padding(0)
        Me.picGraph.MinimumSize = New System.Drawing.Size(1, 1)
        Me.picGraph.Name = "picGraph"
        Me.picGraph.Size = New System.Drawing.Size(614, 131)
        Me.picGraph.TabIndex = 5
        Me.picGraph.TabStop = False
        '
        'MenuStrip2
        '
        Me.MenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cboGraphTrack, Me.cboGraphType, Me.cboGraphMeasurement, Me.cboGraphZoomHorizontal})
        Me.MenuStrip2.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip2.Name = "MenuStrip2"
        Me.MenuStrip2.Size = New System.Drawing.Size(634, 25)
        Me.MenuStrip2.TabIndex = 17
        Me.MenuStrip2.Text = "MenuStrip2"
        '
        'cboGraphTrack
        '
        Me.cboGraphTrack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGraphTrack.MaxDropDownItems = 24
        Me.cboGraphTrack.Name = "cboGraphTrack"
        Me.cboGraphTrack.Size = New System.Drawing.Size(121, 21)
        '
        'cboGraphType
        '
        Me.cboGraphType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGraphType.Items.AddRange(New Object() {"By Time", "By Distance", "Time of Day"})
        Me.cboGraphType.MaxDropDownItems = 24
        Me.cboGraphType.Name = "cboGraphType"
        Me.cboGraphType.Size = New System.Drawing.Size(121, 21)
        '
        'cboGraphMeasurement
        '
        Me.cboGraphMeasurement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGraphMeasurement.Items.AddRange(New Object() {"Speed (km/h)", "Elevation (m)", "Heart Rate (bpm)"})
        Me.cboGraphMeasurement.MaxDropDownItems = 24
        Me.cboGraphMeasurement.Name = "cboGraphMeasurement"
        Me.cboGraphMeasurement.Size = New System.Drawing.Size(121, 21)
        '
        'cboGraphZoomHorizontal
        '
        Me.cboGraphZoomHorizontal.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cboGraphZoomHorizontal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGraphZoomHorizontal.Items.AddRange(New Object() {"100%", "150%", "200%", "300%", "400%", "500%", "750%", "1000%", "1500%", "2000%", "3000%", "4000%", "5000%", "7500%", "10000%"})
        Me.cboGraphZoomHorizontal.MaxDropDownItems = 24
        Me.cboGraphZoomHorizontal.Name = "cboGraphZoomHorizontal"
        Me.cboGraphZoomHorizontal.Size = New System.Drawing.Size(121, 21)
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.TabControl1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.lstTracks)
        Me.SplitContainer3.Panel2MinSize = 24
        Me.SplitContainer3.Size = New System.Drawing.Size(194, 579)
        Me.SplitContainer3.SplitterDistance = 400
        Me.SplitContainer3.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabCalibration)
        Me.TabControl1.Controls.Add(Me.tabCircles)
        Me.TabControl1.Controls.Add(Me.tabPlayback)
        Me.TabControl1.Controls.Add(Me.tabTrack)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(194, 400)
        Me.TabControl1.TabIndex = 0
        '
        'tabCalibration
        '
        Me.tabCalibration.Controls.Add(Me.TextBox4)
        Me.tabCalibration.Controls.Add(Me.txtCalibrationInformation)
        Me.tabCalibration.Controls.Add(Me.TextBox3)
        Me.tabCalibration.Controls.Add(Me.chkUseThisPoint)
        Me.tabCalibration.Controls.Add(Me.btnDelete)
        Me.tabCalibration.Controls.Add(Me.btnOK)
        Me.tabCalibration.Controls.Add(Me.Label4)
        Me.tabCalibration.Controls.Add(Me.txtLongitude)
        Me.tabCalibration.Controls.Add(Me.txtLatitude)
        Me.tabCalibration.Controls.Add(Me.txtPointName)
        Me.tabCalibration.Controls.Add(Me.txtY)
        Me.tabCalibration.Controls.Add(Me.txtX)
        Me.tabCalibration.Controls.Add(Me.Label1)
        Me.tabCalibration.Controls.Add(Me.Label2)
        Me.tabCalibration.Location = New System.Drawing.Point(4, 40)
        Me.tabCalibration.Name = "tabCalibration"
        Me.tabCalibration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCalibration.Size = New System.Drawing.Size(186, 356)
        Me.tabCalibration.TabIndex = 0
        Me.tabCalibration.Text = "Calibration"
        Me.tabCalibration.UseVisualStyleBackColor = True
        '
        'TextBox4
        '
        Me.TextBox4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox4.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox4.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextBox4.Location = New System.Drawing.Point(6, 315)
        Me.TextBox4.Multiline = True
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.ReadOnly = True
        Me.TextBox4.Size = New System.Drawing.Size(174, 35)
        Me.TextBox4.TabIndex = 19
        Me.TextBox4.TabStop = False
        Me.TextBox4.Text = "To calibrate the map, create at least two calibration points by dragging a track w" & _
            "ith the right mouse button."
        '
        'txtCalibrationInformation
        '
        Me.txtCalibrationInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCalibrationInformation.BackColor = System.Drawing.SystemColors.Control
        Me.txtCalibrationInformation.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCalibrationInformation.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtCalibrationInformation.Location = New System.Drawing.Point(72, 264)
        Me.txtCalibrationInformation.Multiline = True
        Me.txtCalibrationInformation.Name = "txtCalibrationInformation"
        Me.txtCalibrationInformation.ReadOnly = True
        Me.txtCalibrationInformation.Size = New System.Drawing.Size(108, 39)
        Me.txtCalibrationInformation.TabIndex = 18
        Me.txtCalibrationInformation.TabStop = False
        Me.txtCalibrationInformation.WordWrap = False
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox3.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextBox3.Location = New System.Drawing.Point(6, 264)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(60, 39)
        Me.TextBox3.TabIndex = 17
        Me.TextBox3.TabStop = False
        Me.TextBox3.Text = "Points Used:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Scale:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Rotation:"
        Me.TextBox3.WordWrap = False
        '
        'chkUseThisPoint
        '
        Me.chkUseThisPoint.AutoSize = True
        Me.chkUseThisPoint.Location = New System.Drawing.Point(6, 175)
        Me.chkUseThisPoint.Name = "chkUseThisPoint"
        Me.chkUseThisPoint.Size = New System.Drawing.Size(150, 17)
        Me.chkUseThisPoint.TabIndex = 5
        Me.chkUseThisPoint.Text = "Use this point - X to toggle"
        Me.chkUseThisPoint.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Enabled = False
        Me.btnDelete.Location = New System.Drawing.Point(6, 228)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(174, 24)
        Me.btnDelete.TabIndex = 7
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(6, 198)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(174, 24)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Point Name (Optional)"
        '
        'txtLongitude
        '
        Me.txtLongitude.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLongitude.Location = New System.Drawing.Point(6, 149)
        Me.txtLongitude.Name = "txtLongitude"
        Me.txtLongitude.Size = New System.Drawing.Size(174, 20)
        Me.txtLongitude.TabIndex = 4
        '
        'txtLatitude
        '
        Me.txtLatitude.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLatitude.Location = New System.Drawing.Point(6, 123)
        Me.txtLatitude.Name = "txtLatitude"
        Me.txtLatitude.Size = New System.Drawing.Size(174, 20)
        Me.txtLatitude.TabIndex = 3
        '
        'txtPointName
        '
        Me.txtPointName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPointName.Location = New System.Drawing.Point(6, 19)
        Me.txtPointName.Name = "txtPointName"
        Me.txtPointName.Size = New System.Drawing.Size(174, 20)
        Me.txtPointName.TabIndex = 0
        '
        'txtY
        '
        Me.txtY.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtY.Location = New System.Drawing.Point(6, 84)
        Me.txtY.Name = "txtY"
        Me.txtY.Size = New System.Drawing.Size(174, 20)
        Me.txtY.TabIndex = 2
        '
        'txtX
        '
        Me.txtX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtX.Location = New System.Drawing.Point(6, 58)
        Me.txtX.Name = "txtX"
        Me.txtX.Size = New System.Drawing.Size(174, 20)
        Me.txtX.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Map (X, Y) - Shift+click to set"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 107)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(164, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Track (Lat, Lon) - Ctrl+click to set"
        '
        'tabCircles
        '
        Me.tabCircles.Controls.Add(Me.btnExportWaypoints)
        Me.tabCircles.Controls.Add(Me.btnImportWaypoints)
        Me.tabCircles.Controls.Add(Me.btnClearCircles)
        Me.tabCircles.Controls.Add(Me.lblNumberOfCircles)
        Me.tabCircles.Controls.Add(Me.Label17)
        Me.tabCircles.Controls.Add(Me.TextBox1)
        Me.tabCircles.Location = New System.Drawing.Point(4, 40)
        Me.tabCircles.Name = "tabCircles"
        Me.tabCircles.Size = New System.Drawing.Size(186, 356)
        Me.tabCircles.TabIndex = 3
        Me.tabCircles.Text = "Circles"
        Me.tabCircles.UseVisualStyleBackColor = True
        '
        'btnExportWaypoints
        '
        Me.btnExportWaypoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportWaypoints.Location = New System.Drawing.Point(6, 91)
        Me.btnExportWaypoints.Name = "btnExportWaypoints"
        Me.btnExportWaypoints.Size = New System.Drawing.Size(174, 24)
        Me.btnExportWaypoints.TabIndex = 2
        Me.btnExportWaypoints.Text = "Export Waypoints"
        Me.btnExportWaypoints.UseVisualStyleBackColor = True
        '
        'btnImportWaypoints
        '
        Me.btnImportWaypoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportWaypoints.Location = New System.Drawing.Point(6, 61)
        Me.btnImportWaypoints.Name = "btnImportWaypoints"
        Me.btnImportWaypoints.Size = New System.Drawing.Size(174, 24)
        Me.btnImportWaypoints.TabIndex = 1
        Me.btnImportWaypoints.Text = "Import Waypoints"
        Me.btnImportWaypoints.UseVisualStyleBackColor = True
        '
        'btnClearCircles
        '
        Me.btnClearCircles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearCircles.Location = New System.Drawing.Point(6, 31)
        Me.btnClearCircles.Name = "btnClearCircles"
        Me.btnClearCircles.Size = New System.Drawing.Size(174, 24)
        Me.btnClearCircles.TabIndex = 0
        Me.btnClearCircles.Text = "Clear Circles"
        Me.btnClearCircles.UseVisualStyleBackColor = True
        '
        'lblNumberOfCircles
        '
        Me.lblNumberOfCircles.AutoSize = True
        Me.lblNumberOfCircles.Location = New System.Drawing.Point(102, 9)
        Me.lblNumberOfCircles.Name = "lblNumberOfCircles"
        Me.lblNumberOfCircles.Size = New System.Drawing.Size(0, 13)
        Me.lblNumberOfCircles.TabIndex = 16
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(3, 9)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(93, 13)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "Number of Circles:"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextBox1.Location = New System.Drawing.Point(6, 127)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(174, 223)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.TabStop = False
        Me.TextBox1.Text = "Control circles are stored by their map (x, y) coordinates." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Add Circle: Right-click" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Move Circle: Right" & _
            "-drag" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Rename Circle: Double-click" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Delete Circle: Ctrl+click"
        '
        'tabPlayback
        '
        Me.tabPlayback.Controls.Add(Me.cboPlaybackSpeed)
        Me.tabPlayback.Controls.Add(Me.lblDate)
        Me.tabPlayback.Controls.Add(Me.Label8)
        Me.tabPlayback.Controls.Add(Me.chkMassStart)
        Me.tabPlayback.Controls.Add(Me.lblTimeOfDay)
        Me.tabPlayback.Controls.Add(Me.lblCourseTime)
        Me.tabPlayback.Controls.Add(Me.Label7)
        Me.tabPlayback.Controls.Add(Me.Label6)
        Me.tabPlayback.Controls.Add(Me.btnStop)
        Me.tabPlayback.Controls.Add(Me.btnPlayPause)
        Me.tabPlayback.Controls.Add(Me.btnSlower)
        Me.tabPlayback.Controls.Add(Me.btnFaster)
        Me.tabPlayback.Controls.Add(Me.Label5)
        Me.tabPlayback.Controls.Add(Me.tbrPlayback)
        Me.tabPlayback.Location = New System.Drawing.Point(4, 40)
        Me.tabPlayback.Name = "tabPlayback"
        Me.tabPlayback.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPlayback.Size = New System.Drawing.Size(186, 356)
        Me.tabPlayback.TabIndex = 1
        Me.tabPlayback.Text = "Playback"
        Me.tabPlayback.UseVisualStyleBackColor = True
        '
        'cboPlaybackSpeed
        '
        Me.cboPlaybackSpeed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPlaybackSpeed.FormattingEnabled = True
        Me.cboPlaybackSpeed.Items.AddRange(New Object() {"1X", "1.5X", "2X", "3X", "4X", "5X", "6X", "7X", "8X", "9X", "10X", "15X", "20X", "30X", "40X", "50X", "60X", "70X", "80X", "90X", "100X", "150X", "200X", "300X", "400X", "500X", "600X", "700X", "800X", "900X", "1000X", "1500X", "2000X", "3600X", "7200X"})
        Me.cboPlaybackSpeed.Location = New System.Drawing.Point(100, 6)
        Me.cboPlaybackSpeed.MaxDropDownItems = 24
        Me.cboPlaybackSpeed.Name = "cboPlaybackSpeed"
        Me.cboPlaybackSpeed.Size = New System.Drawing.Size(56, 21)
        Me.cboPlaybackSpeed.TabIndex = 0
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(81, 69)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(0, 13)
        Me.lblDate.TabIndex = 17
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 69)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Date:"
        '
        'chkMassStart
        '
        Me.chkMassStart.AutoSize = True
        Me.chkMassStart.Location = New System.Drawing.Point(6, 198)
        Me.chkMassStart.Name = "chkMassStart"
        Me.chkMassStart.Size = New System.Drawing.Size(76, 17)
        Me.chkMassStart.TabIndex = 6
        Me.chkMassStart.Text = "Mass Start"
        Me.chkMassStart.UseVisualStyleBackColor = True
        '
        'lblTimeOfDay
        '
        Me.lblTimeOfDay.AutoSize = True
        Me.lblTimeOfDay.Location = New System.Drawing.Point(81, 91)
        Me.lblTimeOfDay.Name = "lblTimeOfDay"
        Me.lblTimeOfDay.Size = New System.Drawing.Size(0, 13)
        Me.lblTimeOfDay.TabIndex = 15
        '
        'lblCourseTime
        '
        Me.lblCourseTime.AutoSize = True
        Me.lblCourseTime.Location = New System.Drawing.Point(81, 113)
        Me.lblCourseTime.Name = "lblCourseTime"
        Me.lblCourseTime.Size = New System.Drawing.Size(0, 13)
        Me.lblCourseTime.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 113)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Course Time:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 91)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Time of Day:"
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(84, 168)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(72, 24)
        Me.btnStop.TabIndex = 5
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnPlayPause
        '
        Me.btnPlayPause.Location = New System.Drawing.Point(6, 168)
        Me.btnPlayPause.Name = "btnPlayPause"
        Me.btnPlayPause.Size = New System.Drawing.Size(72, 24)
        Me.btnPlayPause.TabIndex = 4
        Me.btnPlayPause.Text = "Play"
        Me.btnPlayPause.UseVisualStyleBackColor = True
        '
        'btnSlower
        '
        Me.btnSlower.Location = New System.Drawing.Point(6, 33)
        Me.btnSlower.Name = "btnSlower"
        Me.btnSlower.Size = New System.Drawing.Size(72, 24)
        Me.btnSlower.TabIndex = 1
        Me.btnSlower.Text = "Slower"
        Me.btnSlower.UseVisualStyleBackColor = True
        '
        'btnFaster
        '
        Me.btnFaster.Location = New System.Drawing.Point(84, 33)
        Me.btnFaster.Name = "btnFaster"
        Me.btnFaster.Size = New System.Drawing.Size(72, 24)
        Me.btnFaster.TabIndex = 2
        Me.btnFaster.Text = "Faster"
        Me.btnFaster.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Playback Speed:"
        '
        'tbrPlayback
        '
        Me.tbrPlayback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbrPlayback.AutoSize = False
        Me.tbrPlayback.LargeChange = 60000
        Me.tbrPlayback.Location = New System.Drawing.Point(6, 138)
        Me.tbrPlayback.Maximum = 0
        Me.tbrPlayback.Name = "tbrPlayback"
        Me.tbrPlayback.Size = New System.Drawing.Size(174, 24)
        Me.tbrPlayback.SmallChange = 1000
        Me.tbrPlayback.TabIndex = 3
        Me.tbrPlayback.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tabTrack
        '
        Me.tabTrack.Controls.Add(Me.chkShowGraph)
        Me.tabTrack.Controls.Add(Me.chkSampleSpeedAtPoints)
        Me.tabTrack.Controls.Add(Me.txtTrackInformation)
        Me.tabTrack.Controls.Add(Me.radHeartRate)
        Me.tabTrack.Controls.Add(Me.radElevation)
        Me.tabTrack.Controls.Add(Me.radSpeed)
        Me.tabTrack.Controls.Add(Me.radSingleColor)
        Me.tabTrack.Controls.Add(Me.Label18)
        Me.tabTrack.Location = New System.Drawing.Point(4, 40)
        Me.tabTrack.Name = "tabTrack"
        Me.tabTrack.Size = New System.Drawing.Size(186, 356)
        Me.tabTrack.TabIndex = 4
        Me.tabTrack.Text = "Track"
        Me.tabTrack.UseVisualStyleBackColor = True
        '
        'chkShowGraph
        '
        Me.chkShowGraph.AutoSize = True
        Me.chkShowGraph.Checked = True
        Me.chkShowGraph.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowGraph.Location = New System.Drawing.Point(6, 96)
        Me.chkShowGraph.Name = "chkShowGraph"
        Me.chkShowGraph.Size = New System.Drawing.Size(85, 17)
        Me.chkShowGraph.TabIndex = 5
        Me.chkShowGraph.Text = "Show Graph"
        Me.chkShowGraph.UseVisualStyleBackColor = True
        '
        'chkSampleSpeedAtPoints
        '
        Me.chkSampleSpeedAtPoints.AutoSize = True
        Me.chkSampleSpeedAtPoints.Location = New System.Drawing.Point(6, 73)
        Me.chkSampleSpeedAtPoints.Name = "chkSampleSpeedAtPoints"
        Me.chkSampleSpeedAtPoints.Size = New System.Drawing.Size(139, 17)
        Me.chkSampleSpeedAtPoints.TabIndex = 4
        Me.chkSampleSpeedAtPoints.Text = "Sample Speed at Points"
        Me.chkSampleSpeedAtPoints.UseVisualStyleBackColor = True
        '
        'txtTrackInformation
        '
        Me.txtTrackInformation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrackInformation.BackColor = System.Drawing.SystemColors.Control
        Me.txtTrackInformation.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrackInformation.Location = New System.Drawing.Point(6, 123)
        Me.txtTrackInformation.Multiline = True
        Me.txtTrackInformation.Name = "txtTrackInformation"
        Me.txtTrackInformation.ReadOnly = True
        Me.txtTrackInformation.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtTrackInformation.Size = New System.Drawing.Size(174, 227)
        Me.txtTrackInformation.TabIndex = 6
        Me.txtTrackInformation.WordWrap = False
        '
        'radHeartRate
        '
        Me.radHeartRate.AutoSize = True
        Me.radHeartRate.Location = New System.Drawing.Point(75, 47)
        Me.radHeartRate.Name = "radHeartRate"
        Me.radHeartRate.Size = New System.Drawing.Size(77, 17)
        Me.radHeartRate.TabIndex = 3
        Me.radHeartRate.Text = "Heart Rate"
        Me.radHeartRate.UseVisualStyleBackColor = True
        '
        'radElevation
        '
        Me.radElevation.AutoSize = True
        Me.radElevation.Location = New System.Drawing.Point(75, 27)
        Me.radElevation.Name = "radElevation"
        Me.radElevation.Size = New System.Drawing.Size(69, 17)
        Me.radElevation.TabIndex = 2
        Me.radElevation.Text = "Elevation"
        Me.radElevation.UseVisualStyleBackColor = True
        '
        'radSpeed
        '
        Me.radSpeed.AutoSize = True
        Me.radSpeed.Location = New System.Drawing.Point(6, 47)
        Me.radSpeed.Name = "radSpeed"
        Me.radSpeed.Size = New System.Drawing.Size(56, 17)
        Me.radSpeed.TabIndex = 1
        Me.radSpeed.Text = "Speed"
        Me.radSpeed.UseVisualStyleBackColor = True
        '
        'radSingleColor
        '
        Me.radSingleColor.AutoSize = True
        Me.radSingleColor.Checked = True
        Me.radSingleColor.Location = New System.Drawing.Point(6, 27)
        Me.radSingleColor.Name = "radSingleColor"
        Me.radSingleColor.Size = New System.Drawing.Size(53, 17)
        Me.radSingleColor.TabIndex = 0
        Me.radSingleColor.TabStop = True
        Me.radSingleColor.Text = "Track"
        Me.radSingleColor.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(3, 6)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(128, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Color tracks according to:"
        '
        'lstTracks
        '
        Me.lstTracks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTracks.CheckBoxes = True
        Me.lstTracks.HideSelection = False
        Me.lstTracks.LabelEdit = True
        Me.lstTracks.Location = New System.Drawing.Point(0, 0)
        Me.lstTracks.Name = "lstTracks"
        Me.lstTracks.ShowRootLines = False
        Me.lstTracks.Size = New System.Drawing.Size(194, 175)
        Me.lstTracks.TabIndex = 0
        '
        'dlgOpen
        '
        Me.dlgOpen.DefaultExt = "ogps"
        Me.dlgOpen.Filter = "OGPS Files (*.ogps)|*.ogps|All Files (*.*)|*.*"
        Me.dlgOpen.Title = "Open"
        '
        'dlgSaveAs
        '
        Me.dlgSaveAs.DefaultExt = "ogps"
        Me.dlgSaveAs.Filter = "OGPS Files (*.ogps)|*.ogps|All Files (*.*)|*.*"
        Me.dlgSaveAs.Title = "Save As"
        '
        'dlgOpenMapImage
        '
        Me.dlgOpenMapImage.Filter = resources.GetString("dlgOpenMapImage.Filter")
        Me.dlgOpenMapImage.Title = "Open Map Image"
        '
        'dlgLoadTracks
        '
        Me.dlgLoadTracks.Filter = "Supported Track Files (*.tcx;*.gpx;*.ogps)|*.tcx;*.gpx;*.ogps|Garmin Training Cen" & _
            "ter Database Files (*.tcx)|*.tcx|GPX Files (*.gpx)|*.gpx|OGPS Files (*.ogps)|*.o" & _
            "gps|All Files (*.*)|*.*"
        Me.dlgLoadTracks.Multiselect = True
        Me.dlgLoadTracks.Title = "Select Track File(s)"
        '
        'dlgExportImage
        '
        Me.dlgExportImage.DefaultExt = " "
        Me.dlgExportImage.Filter = "Bitmap Files (*.bmp)|*.bmp|GIF Files (*.gif)|*.gif|JPEG Files (*.jpg;*.jpeg)|*.jpg" & _
            ";*.jpeg|PNG Files (*.png)|*.png|TIFF Files (*.tif;*.tiff)|*.tif;*.tiff"
        Me.dlgExportImage.Title = "Export Image"
        '
        'dlgImportWaypoints
        '
        Me.dlgImportWaypoints.DefaultExt = "gpx"
        Me.dlgImportWaypoints.Filter = "GPX Files (*.gpx)|*.gpx|All Files (*.*)|*.*"
        Me.dlgImportWaypoints.Title = "Import Waypoints"
        '
        'dlgExportWaypoints
        '
        Me.dlgExportWaypoints.DefaultExt = "gpx"
        Me.dlgExportWaypoints.Filter = "GPX Files (*.gpx)|*.gpx"
        Me.dlgExportWaypoints.Title = "Export Waypoints"
        '
        'tmrPlayback
        '
        Me.tmrPlayback.Interval = 10
        '
        'TrackContextMenuStrip
        '
        Me.TrackContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TrackMoveUpToolStripMenuItem, Me.TrackMoveDownToolStripMenuItem, Me.TrackChangeColorToolStripMenuItem, Me.TrackDeleteToolStripMenuItem, Me.TrackRenameToolStripMenuItem, Me.TrackViewOnMapToolStripMenuItem})
        Me.TrackContextMenuStrip.Name = "TrackContextMenuStrip"
        Me.TrackContextMenuStrip.Size = New System.Drawing.Size(163, 136)
        '
        'TrackMoveUpToolStripMenuItem
        '
        Me.TrackMoveUpToolStripMenuItem.Name = "TrackMoveUpToolStripMenuItem"
        Me.TrackMoveUpToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TrackMoveUpToolStripMenuItem.Text = "Move &Up [U]"
        '
        'TrackMoveDownToolStripMenuItem
        '
        Me.TrackMoveDownToolStripMenuItem.Name = "TrackMoveDownToolStripMenuItem"
        Me.TrackMoveDownToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TrackMoveDownToolStripMenuItem.Text = "Move &Down [D]"
        '
        'TrackChangeColorToolStripMenuItem
        '
        Me.TrackChangeColorToolStripMenuItem.Name = "TrackChangeColorToolStripMenuItem"
        Me.TrackChangeColorToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TrackChangeColorToolStripMenuItem.Text = "Change &Color..."
        '
        'TrackDeleteToolStripMenuItem
        '
        Me.TrackDeleteToolStripMenuItem.Name = "TrackDeleteToolStripMenuItem"
        Me.TrackDeleteToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TrackDeleteToolStripMenuItem.Text = "D&elete..."
        '
        'TrackRenameToolStripMenuItem
        '
        Me.TrackRenameToolStripMenuItem.Name = "TrackRenameToolStripMenuItem"
        Me.TrackRenameToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TrackRenameToolStripMenuItem.Text = "&Rename"
        '
        'TrackViewOnMapToolStripMenuItem
        '
        Me.TrackViewOnMapToolStripMenuItem.Name = "TrackViewOnMapToolStripMenuItem"
        Me.TrackViewOnMapToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TrackViewOnMapToolStripMenuItem.Text = "&View on Map"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(832, 603)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "OGPS"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        Me.SplitContainer2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip2.ResumeLayout(False)
        Me.MenuStrip2.PerformLayout()
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tabCalibration.ResumeLayout(False)
        Me.tabCalibration.PerformLayout()
        Me.tabCircles.ResumeLayout(False)
        Me.tabCircles.PerformLayout()
        Me.tabPlayback.ResumeLayout(False)
        Me.tabPlayback.PerformLayout()
        CType(Me.tbrPlayback, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabTrack.ResumeLayout(False)
        Me.tabTrack.PerformLayout()
        Me.TrackContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
