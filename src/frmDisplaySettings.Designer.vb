<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDisplaySettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDisplaySettings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboTrackGraphColors = New System.Windows.Forms.ComboBox()
        Me.btnTrackGraphColor0 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboNewTrackColors = New System.Windows.Forms.ComboBox()
        Me.btnNewTrackColor0 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblFirstFeatureName = New System.Windows.Forms.Label()
        Me.btnFirstFeatureColor = New System.Windows.Forms.Button()
        Me.txtFirstFeatureSize = New System.Windows.Forms.TextBox()
        Me.txtFirstFeatureWidth = New System.Windows.Forms.TextBox()
        Me.chkFirstFeatureLabels = New System.Windows.Forms.CheckBox()
        Me.tbrFirstFeatureOpacity = New System.Windows.Forms.TrackBar()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnUndoAll = New System.Windows.Forms.Button()
        Me.btnReload = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        CType(Me.tbrFirstFeatureOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(137, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Number"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(191, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Colors"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Track/Graph Colors"
        '
        'cboTrackGraphColors
        '
        Me.cboTrackGraphColors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrackGraphColors.FormattingEnabled = True
        Me.cboTrackGraphColors.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cboTrackGraphColors.Location = New System.Drawing.Point(140, 25)
        Me.cboTrackGraphColors.MaxDropDownItems = 24
        Me.cboTrackGraphColors.Name = "cboTrackGraphColors"
        Me.cboTrackGraphColors.Size = New System.Drawing.Size(48, 21)
        Me.cboTrackGraphColors.TabIndex = 3
        '
        'btnTrackGraphColor0
        '
        Me.btnTrackGraphColor0.Location = New System.Drawing.Point(194, 25)
        Me.btnTrackGraphColor0.Name = "btnTrackGraphColor0"
        Me.btnTrackGraphColor0.Size = New System.Drawing.Size(21, 21)
        Me.btnTrackGraphColor0.TabIndex = 4
        Me.btnTrackGraphColor0.UseVisualStyleBackColor = False
        Me.btnTrackGraphColor0.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(92, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "New Track Colors"
        '
        'cboNewTrackColors
        '
        Me.cboNewTrackColors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNewTrackColors.FormattingEnabled = True
        Me.cboNewTrackColors.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cboNewTrackColors.Location = New System.Drawing.Point(140, 52)
        Me.cboNewTrackColors.MaxDropDownItems = 24
        Me.cboNewTrackColors.Name = "cboNewTrackColors"
        Me.cboNewTrackColors.Size = New System.Drawing.Size(48, 21)
        Me.cboNewTrackColors.TabIndex = 6
        '
        'btnNewTrackColor0
        '
        Me.btnNewTrackColor0.Location = New System.Drawing.Point(194, 52)
        Me.btnNewTrackColor0.Name = "btnNewTrackColor0"
        Me.btnNewTrackColor0.Size = New System.Drawing.Size(21, 21)
        Me.btnNewTrackColor0.TabIndex = 7
        Me.btnNewTrackColor0.UseVisualStyleBackColor = False
        Me.btnNewTrackColor0.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(137, 85)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Color"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(191, 85)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(27, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Size"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(245, 85)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Width"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(299, 85)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(38, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Labels"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(353, 85)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(43, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Opacity"
        '
        'lblFirstFeatureName
        '
        Me.lblFirstFeatureName.AutoSize = True
        Me.lblFirstFeatureName.Location = New System.Drawing.Point(12, 105)
        Me.lblFirstFeatureName.Name = "lblFirstFeatureName"
        Me.lblFirstFeatureName.Size = New System.Drawing.Size(65, 13)
        Me.lblFirstFeatureName.TabIndex = 13
        Me.lblFirstFeatureName.Text = "First Feature"
        Me.lblFirstFeatureName.Visible = False
        '
        'btnFirstFeatureColor
        '
        Me.btnFirstFeatureColor.Location = New System.Drawing.Point(140, 101)
        Me.btnFirstFeatureColor.Name = "btnFirstFeatureColor"
        Me.btnFirstFeatureColor.Size = New System.Drawing.Size(48, 21)
        Me.btnFirstFeatureColor.TabIndex = 14
        Me.btnFirstFeatureColor.UseVisualStyleBackColor = False
        Me.btnFirstFeatureColor.Visible = False
        '
        'txtFirstFeatureSize
        '
        Me.txtFirstFeatureSize.Location = New System.Drawing.Point(194, 102)
        Me.txtFirstFeatureSize.Name = "txtFirstFeatureSize"
        Me.txtFirstFeatureSize.Size = New System.Drawing.Size(48, 20)
        Me.txtFirstFeatureSize.TabIndex = 15
        Me.txtFirstFeatureSize.Visible = False
        '
        'txtFirstFeatureWidth
        '
        Me.txtFirstFeatureWidth.Location = New System.Drawing.Point(248, 102)
        Me.txtFirstFeatureWidth.Name = "txtFirstFeatureWidth"
        Me.txtFirstFeatureWidth.Size = New System.Drawing.Size(48, 20)
        Me.txtFirstFeatureWidth.TabIndex = 16
        Me.txtFirstFeatureWidth.Visible = False
        '
        'chkFirstFeatureLabels
        '
        Me.chkFirstFeatureLabels.AutoSize = True
        Me.chkFirstFeatureLabels.Location = New System.Drawing.Point(318, 105)
        Me.chkFirstFeatureLabels.Name = "chkFirstFeatureLabels"
        Me.chkFirstFeatureLabels.Size = New System.Drawing.Size(15, 14)
        Me.chkFirstFeatureLabels.TabIndex = 17
        Me.chkFirstFeatureLabels.UseVisualStyleBackColor = True
        Me.chkFirstFeatureLabels.Visible = False
        '
        'tbrFirstFeatureOpacity
        '
        Me.tbrFirstFeatureOpacity.LargeChange = 32
        Me.tbrFirstFeatureOpacity.Location = New System.Drawing.Point(356, 101)
        Me.tbrFirstFeatureOpacity.Maximum = 255
        Me.tbrFirstFeatureOpacity.Name = "tbrFirstFeatureOpacity"
        Me.tbrFirstFeatureOpacity.Size = New System.Drawing.Size(102, 42)
        Me.tbrFirstFeatureOpacity.TabIndex = 18
        Me.tbrFirstFeatureOpacity.TickFrequency = 32
        Me.tbrFirstFeatureOpacity.Visible = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(12, 137)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 19
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnUndoAll
        '
        Me.btnUndoAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUndoAll.Enabled = False
        Me.btnUndoAll.Location = New System.Drawing.Point(93, 137)
        Me.btnUndoAll.Name = "btnUndoAll"
        Me.btnUndoAll.Size = New System.Drawing.Size(75, 23)
        Me.btnUndoAll.TabIndex = 20
        Me.btnUndoAll.Text = "Undo All"
        Me.btnUndoAll.UseVisualStyleBackColor = True
        '
        'btnReload
        '
        Me.btnReload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReload.Enabled = False
        Me.btnReload.Location = New System.Drawing.Point(174, 137)
        Me.btnReload.Name = "btnReload"
        Me.btnReload.Size = New System.Drawing.Size(75, 23)
        Me.btnReload.TabIndex = 21
        Me.btnReload.Text = "Reload"
        Me.btnReload.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Enabled = False
        Me.btnReset.Location = New System.Drawing.Point(255, 137)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 22
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Location = New System.Drawing.Point(336, 137)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 23
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'frmDisplaySettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(470, 172)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnReload)
        Me.Controls.Add(Me.btnUndoAll)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.tbrFirstFeatureOpacity)
        Me.Controls.Add(Me.chkFirstFeatureLabels)
        Me.Controls.Add(Me.txtFirstFeatureWidth)
        Me.Controls.Add(Me.txtFirstFeatureSize)
        Me.Controls.Add(Me.btnFirstFeatureColor)
        Me.Controls.Add(Me.lblFirstFeatureName)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnNewTrackColor0)
        Me.Controls.Add(Me.cboNewTrackColors)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnTrackGraphColor0)
        Me.Controls.Add(Me.cboTrackGraphColors)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDisplaySettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Display Settings"
        CType(Me.tbrFirstFeatureOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboTrackGraphColors As System.Windows.Forms.ComboBox
    Friend WithEvents btnTrackGraphColor0 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboNewTrackColors As System.Windows.Forms.ComboBox
    Friend WithEvents btnNewTrackColor0 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblFirstFeatureName As System.Windows.Forms.Label
    Friend WithEvents btnFirstFeatureColor As System.Windows.Forms.Button
    Friend WithEvents txtFirstFeatureSize As System.Windows.Forms.TextBox
    Friend WithEvents txtFirstFeatureWidth As System.Windows.Forms.TextBox
    Friend WithEvents chkFirstFeatureLabels As System.Windows.Forms.CheckBox
    Friend WithEvents tbrFirstFeatureOpacity As System.Windows.Forms.TrackBar
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnUndoAll As System.Windows.Forms.Button
    Friend WithEvents btnReload As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button

End Class
