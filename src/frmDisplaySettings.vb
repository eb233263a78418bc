''' <summary>
''' Builds a settings window whose controls are mostly generated at load time from frmMain.Display:
''' one row of colour buttons for each of two colour lists, and one row of controls per feature
''' setting. Each generated control is handed to the object that owns the setting, and that object
''' then fills it. Tab order follows creation order through the NextTabIndex counter, so the colour
''' rows come first, then the features, then the five fixed buttons. Settings travel as the string
''' from Display.Save. The form snapshots that string each time it is shown, and compares the
''' current string with the snapshot, the initial string and the default string to enable Undo All,
''' Reload and Reset.
''' </summary>
Public Class frmDisplaySettings

    ''' <summary>
    ''' Number of buttons made per colour list; it sets both the array size and the width of the
    ''' button row.
    ''' </summary>
    Const ColorSetButtons As Integer = 10
    ''' <summary>
    ''' Read and advanced only by NextTabIndex; starting at 0 gives the first created control tab
    ''' index 0.
    ''' </summary>
    Dim NextTabIndexToReturn As Integer = 0
    ''' <summary>
    ''' Snapshot taken each time the form is shown; Undo All restores it and SettingsChanged
    ''' compares against it.
    ''' </summary>
    Dim OldSettings As String

    Private Sub frmDisplaySettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Main window gets focus before this one hides.
        frmMain.Focus()
        Hide()
        ' Only a user close is cancelled, so the form is just hidden and its generated controls
        ' and snapshot survive; closes for other reasons, such as application exit, go ahead.
        If e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
    End Sub

    Private Sub frmDisplaySettings_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyData includes the modifier keys, so each case matches only that exact combination;
        ' adding Shift, for example, matches neither.
        Select Case e.KeyData
            Case Keys.Control Or Keys.Alt Or Keys.C
                My.Computer.Clipboard.SetText(frmMain.Display.Save, TextDataFormat.UnicodeText)
            Case Keys.Control Or Keys.Alt Or Keys.V
                ' The message appears only when Load returns False for the clipboard text.
                If Not frmMain.Display.Load(My.Computer.Clipboard.GetText(TextDataFormat.UnicodeText)) Then MsgBox("Error loading settings from clipboard")
            Case Else
        End Select
    End Sub

    Private Sub frmDisplaySettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Grows the height by 27 pixels per setting beyond three, the same row spacing
        ' CreateFeatureControls uses; with 8 settings the form is 135 pixels taller.
        Size = New System.Drawing.Size(Size.Width, Size.Height + 27 * (frmMain.Display.SettingList.Count - 3))
        ' Call order fixes tab order: colour rows, then features, then the buttons below.
        CreateColorListControls(frmMain.Display.TrackGraphColors, cboTrackGraphColors, btnTrackGraphColor0)
        CreateColorListControls(frmMain.Display.NewTrackColors, cboNewTrackColors, btnNewTrackColor0)
        CreateFeatureControls()

        btnClose.TabIndex = NextTabIndex()
        btnUndoAll.TabIndex = NextTabIndex()
        btnReload.TabIndex = NextTabIndex()
        btnReset.TabIndex = NextTabIndex()
        btnHelp.TabIndex = NextTabIndex()
    End Sub

    Private Sub frmDisplaySettings_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Visible Then
            ' The snapshot is retaken on every show, so Undo All reverts only changes made since
            ' the window was last opened.
            OldSettings = frmMain.Display.Save
            SettingsChanged()
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        frmMain.Focus()
        Hide()
    End Sub

    Private Sub btnUndoAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndoAll.Click
        frmMain.Display.Load(OldSettings)
    End Sub

    Private Sub btnReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReload.Click
        frmMain.Display.Load(frmMain.Display.InitialSettings)
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Application settings are reset before the default display string is loaded.
        My.Settings.Reset()
        frmMain.Display.Load(frmMain.Display.DefaultSettings)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("The first set of track colors is used to color tracks according to speed, elevation, or heart rate. The second set is used to assign colors to new tracks when they are loaded." & vbCrLf & vbCrLf & _
            "For point features, the circles are open if a line width is specified and filled if the width field is blank." & vbCrLf & vbCrLf & _
            "If the features are hard to see regardless of their colors, then dim or brighten the map by setting a shading color and adjusting the shading opacity." & vbCrLf & vbCrLf & _
            "The Undo All button changes the display settings to what they were when the settings window was opened. The Reload button changes the display settings to what they were when the application was started. The Reset button changes the display settings to the application defaults." _
            , MsgBoxStyle.OkOnly, "Display Settings Help")
    End Sub

    Public Sub SettingsChanged()
        Dim settings As String = frmMain.Display.Save
        ' Each button is enabled only when pressing it would actually change the settings.
        btnUndoAll.Enabled = settings <> OldSettings
        btnReload.Enabled = settings <> frmMain.Display.InitialSettings
        btnReset.Enabled = settings <> frmMain.Display.DefaultSettings
    End Sub

    Private Sub CreateFeatureControls()
        Dim ColorButton As Button
        Dim LabelCheckbox As CheckBox
        ' The designer's "First" controls supply the position of the first row; each later row
        ' sits 27 pixels lower.
        Dim ColorLocation As Point = btnFirstFeatureColor.Location
        Dim MyFeature As Feature
        Dim LabelLocation As Point = lblFirstFeatureName.Location
        Dim SizeLocation As Point = txtFirstFeatureSize.Location
        Dim WidthLocation As Point = txtFirstFeatureWidth.Location
        Dim LabelsLocation As Point = chkFirstFeatureLabels.Location
        Dim OpacityBarLocation As Point = tbrFirstFeatureOpacity.Location
        Dim OpacityBar As TrackBar
        Dim TextBox As TextBox
        Dim Label As Label
        Dim DS As DisplaySetting
        For Each DS In frmMain.Display.SettingList
            If DS.IsFeature Then
                ' The IsFeature check keeps this conversion to settings that are features; other
                ' settings get no row.
                MyFeature = DS
                Label = New Label
                With Label
                    .AutoSize = True
                    .Location = LabelLocation
                    .Text = MyFeature.Name
                End With
                Controls.Add(Label)

                ' Each optional control is created only if the feature has that property; the
                ' column x positions stay fixed, so a missing control leaves a gap and the rows
                ' stay aligned.
                If MyFeature.HasColor Then
                    ColorButton = New Button
                    With ColorButton
                        .Location = ColorLocation
                        .Size = btnFirstFeatureColor.Size
                        .TabIndex = NextTabIndex()
                        .UseVisualStyleBackColor = False
                    End With
                    Controls.Add(ColorButton)
                    MyFeature.btnColor = ColorButton
                End If

                If MyFeature.HasSize Then
                    TextBox = New TextBox
                    With TextBox
                        .Location = SizeLocation
                        .Size = txtFirstFeatureSize.Size
                        .TabIndex = NextTabIndex()
                    End With
                    Controls.Add(TextBox)
                    MyFeature.txtSize = TextBox
                End If

                If MyFeature.HasWidth Then
                    TextBox = New TextBox
                    With TextBox
                        .Location = WidthLocation
                        .Size = txtFirstFeatureWidth.Size
                        .TabIndex = NextTabIndex()
                    End With
                    Controls.Add(TextBox)
                    MyFeature.txtWidth = TextBox
                End If

                If MyFeature.HasLabels Then
                    LabelCheckbox = New CheckBox
                    With LabelCheckbox
                        .AutoSize = True
                        .Location = LabelsLocation
                        .Size = chkFirstFeatureLabels.Size
                        .TabIndex = NextTabIndex()
                        .UseVisualStyleBackColor = True
                    End With
                    Controls.Add(LabelCheckbox)
                    MyFeature.chkLabels = LabelCheckbox
                End If

                If MyFeature.HasOpacity Then
                    OpacityBar = New TrackBar
                    With OpacityBar
                        ' The range is 0 to 255; large changes and ticks every 32 give about eight
                        ' steps across it.
                        .LargeChange = 32
                        .Location = OpacityBarLocation
                        .Maximum = 255
                        .Size = tbrFirstFeatureOpacity.Size
                        .TabIndex = NextTabIndex()
                        .TickFrequency = 32
                    End With
                    Controls.Add(OpacityBar)
                    ' Brought to the front so it draws over any controls it overlaps.
                    OpacityBar.BringToFront()
                    MyFeature.tbrOpacity = OpacityBar
                End If

                ' Runs once all of this feature's controls are attached, so it can fill them with
                ' the current values.
                MyFeature.UpdateControls()

                ' Advanced only after a feature row, so non-feature settings leave no blank row.
                LabelLocation.Y += 27
                ColorLocation.Y += 27
                SizeLocation.Y += 27
                WidthLocation.Y += 27
                LabelsLocation.Y += 27
                OpacityBarLocation.Y += 27
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes ColorSetButtons colour buttons in a row from the hidden template button and hands them,
    ''' with the count list, to the colour list.
    ''' </summary>
    Private Sub CreateColorListControls(ByRef ColorList As ColorList, ByRef NumberOfColors As ComboBox, ByRef TemplateButton As Button)
        ' An upper bound of ColorSetButtons - 1 gives exactly ColorSetButtons elements.
        Dim ColorButtons(ColorSetButtons - 1) As Button
        NumberOfColors.TabIndex = NextTabIndex()
        For I As Integer = 0 To ColorSetButtons - 1
            ColorButtons(I) = New Button
            With ColorButtons(I)
                ' Buttons sit 3 pixels apart; with a 20-pixel-wide template, button 3 starts at
                ' the template's Left + 69.
                .Location = New Point(TemplateButton.Left + I * (TemplateButton.Width + 3), TemplateButton.Top)
                .Size = TemplateButton.Size
                ' The index in Tag lets the single shared click handler tell which colour was
                ' clicked.
                .Tag = I
                .TabIndex = NextTabIndex()
                .UseVisualStyleBackColor = False
            End With
            ' Every button in the row shares the colour list's handler.
            AddHandler ColorButtons(I).Click, AddressOf ColorList.btnColor_Click
            Controls.Add(ColorButtons(I))
        Next
        ' The combo box and buttons are attached first, so UpdateControls can fill them.
        ColorList.cboNumberOfColors = NumberOfColors
        ColorList.btnColor = ColorButtons
        ColorList.UpdateControls()
    End Sub

    Private Function NextTabIndex() As Integer
        ' Returns the current value, then advances it: the first call gives 0, the second 1, and
        ' so on.
        NextTabIndex = NextTabIndexToReturn
        NextTabIndexToReturn += 1
    End Function
End Class
