' Holds the program's display settings (two color lists and fourteen drawn features) and converts
' them to and from a block of "Name: values" text lines. Field initializers create each setting
' and register it in an ordered list and a name dictionary, and that list order drives both saving
' and event wiring. A Feature can be bound to WinForms controls; editing a control updates the
' stored value and raises SettingChanged. DisplaySettings routes that event to a handler for the
' setting's kind, which refreshes the settings form and usually the main form. Loading applies
' each recognised line, and if any line throws, a previously saved snapshot is reapplied so
' earlier values stay in force.
Imports System.Drawing
Imports System.Windows.Forms

Public Class DisplaySettings

    ''' <summary>
    ''' Field initializers have already created and registered every setting before this body runs.
    ''' Each change event goes to the handler for its kind: the two color lists and Map Shading get
    ''' their own handlers, and every other feature shares FeaturesChanged. DefaultSettings is
    ''' captured before loading so that a string which throws part-way can be replaced by the
    ''' defaults. InitialSettings then records what was actually applied; unlike Load, no forms are
    ''' notified here.
    ''' </summary>
    Public Sub New(ByRef Settings As String)

        For Each s As DisplaySetting In SettingList
            If TrackGraphColors.Equals(s) Then
                AddHandler s.SettingChanged, AddressOf TrackGraphColorsChanged
            ElseIf NewTrackColors.Equals(s) Then
                AddHandler s.SettingChanged, AddressOf NewTrackColorsChanged
            ElseIf MapShading.Equals(s) Then
                AddHandler s.SettingChanged, AddressOf MapShadingChanged
            Else
                AddHandler s.SettingChanged, AddressOf FeaturesChanged
            End If
        Next

        DefaultSettings = Save()
        Try
            LoadSettings(Settings)
        Catch
            LoadSettings(DefaultSettings)
        End Try
        InitialSettings = Save()

    End Sub

    ''' <summary>
    ''' Snapshots the current values first. If applying Settings throws, the snapshot is reapplied,
    ''' which overwrites any lines already loaded, and False is returned without notifying the
    ''' forms. On success both forms are told once that everything changed, because Feature.Load
    ''' itself raises no SettingChanged.
    ''' </summary>
    Public Function Load(ByRef Settings As String) As Boolean
        Dim CurrentSettings As String = Save()
        Try
            LoadSettings(Settings)
        Catch
            LoadSettings(CurrentSettings)
            Return False
        End Try
        AllDisplaySettingsChanged()
        Return True
    End Function

    ''' <summary>
    ''' Writes one "Name: values" line per setting in SettingList order, each ending in CRLF, so the
    ''' result can be read back by LoadSettings; with the settings below that is sixteen lines.
    ''' </summary>
    Public Function Save() As String
        Dim Settings As String = ""
        For Each s As DisplaySetting In SettingList
            Settings &= s.Save & vbCrLf
        Next
        Return Settings
    End Function

    ' Interface for loading settings from and saving settings to text files.
    Private Sub LoadSettings(ByRef Settings As String)
        Dim Key As String
        Dim Value As String
        Dim NameValue() As String
        ' RemoveEmptyEntries drops blank lines, and lines without a colon are skipped. The key is
        ' the text before the first colon and the value is the text up to any second colon.
        ' Unknown keys are ignored, so a string naming only some settings changes just those.
        ' Exceptions from a setting's own Load propagate to Load or the constructor.
        For Each s As String In Settings.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If s.Contains(":") Then
                NameValue = s.Split(":"c)
                Key = Trim(NameValue(0))
                Value = Trim(NameValue(1))
                If SettingDictionary.ContainsKey(Key) Then
                    SettingDictionary(Key).Load(Value)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' These must be declared before the setting fields below, because VB runs field initializers
    ''' in declaration order and those initializers add to these collections. Dictionary.Add throws
    ''' on a repeated name, so every setting name must be unique.
    ''' </summary>
    Public SettingList As New List(Of DisplaySetting)
    Public SettingDictionary As New Dictionary(Of String, DisplaySetting)

    ''' <summary>
    ''' Text of the values set by the field initializers, and of the values in force once the
    ''' constructor finished loading.
    ''' </summary>
    Public DefaultSettings As String
    Public InitialSettings As String

    ''' <summary>
    ''' Each factory builds a setting and registers it in both collections. The Feature helpers fill
    ''' values their type does not use with 0 or False, and the colorless ones store black with the
    ''' given alpha, so only the opacity carries meaning.
    ''' </summary>
    Private Function NewColorList(ByRef Name As String, ByRef ColorArray() As Color) As ColorList
        Dim cl As New ColorList(Name, ColorArray)
        SettingList.Add(cl)
        SettingDictionary.Add(Name, cl)
        Return cl
    End Function
    Private Function NewFeature(ByRef Name As String, ByRef Type As Feature.FeatureType, ByRef Color As Color, ByRef Size As Single, ByRef Width As Single, ByRef Labels As Boolean) As Feature
        Dim f As New Feature(Name, Type, Color, Size, Width, Labels)
        SettingList.Add(f)
        SettingDictionary.Add(Name, f)
        Return f
    End Function
    Private Function NewPoint(ByRef Name As String, ByRef Color As Color, ByRef Size As Single, ByRef Width As Single, ByRef Labels As Boolean) As Feature
        Return NewFeature(Name, Feature.FeatureType.Point, Color, Size, Width, Labels)
    End Function
    Private Function NewPointColorless(ByRef Name As String, ByRef Opacity As Integer, ByRef Size As Single, ByRef Width As Single, ByRef Labels As Boolean) As Feature
        Return NewFeature(Name, Feature.FeatureType.PointColorless, Color.FromArgb(Opacity, 0, 0, 0), Size, Width, Labels)
    End Function
    Private Function NewPointLabelless(ByRef Name As String, ByRef Color As Color, ByRef Size As Single, ByRef Width As Single) As Feature
        Return NewFeature(Name, Feature.FeatureType.PointLabelless, Color, Size, Width, False)
    End Function
    Private Function NewLine(ByRef Name As String, ByRef Color As Color, ByRef Width As Single) As Feature
        Return NewFeature(Name, Feature.FeatureType.Line, Color, 0, Width, False)
    End Function
    Private Function NewLineColorless(ByRef Name As String, ByRef Opacity As Integer, ByRef Width As Single) As Feature
        Return NewFeature(Name, Feature.FeatureType.LineColorless, Color.FromArgb(Opacity, 0, 0, 0), 0, Width, False)
    End Function
    Private Function NewShading(ByRef Name As String, ByRef Color As Color) As Feature
        Return NewFeature(Name, Feature.FeatureType.Shading, Color, 0, 0, False)
    End Function
    Private Function NewBackground(ByRef Name As String, ByRef Color As Color) As Feature
        Return NewFeature(Name, Feature.FeatureType.Background, Color, 0, 0, False)
    End Function

    ''' <summary>
    ''' Every setting is created here during construction. For example, "Tracks (Checked)" is a
    ''' colorless line with alpha 255 and width 4, saved as name, alpha, red, green, blue, size,
    ''' width and labels.
    ''' </summary>
    Public TrackGraphColors As ColorList = NewColorList("Track/Graph Colors", _
                        {Color.FromArgb(255, 0, 0), Color.FromArgb(255, 255, 0), Color.FromArgb(0, 255, 0)})
    Public NewTrackColors As ColorList = NewColorList("New Track Colors", _
                        {Color.FromArgb(255, 0, 0), Color.FromArgb(0, 255, 0), Color.FromArgb(255, 255, 0), _
                        Color.FromArgb(0, 128, 255), Color.FromArgb(255, 128, 0), Color.FromArgb(255, 0, 255), _
                        Color.FromArgb(128, 0, 255)})
    Public TrackChecked As Feature = NewLineColorless("Tracks (Checked)", 255, 4)
    Public TrackUnchecked As Feature = NewLineColorless("Tracks (Unchecked)", 255, 1)
    Public LapPointChecked As Feature = NewPoint("Lap Points (Checked)", Color.FromArgb(0, 255, 255), 24, 3, True)
    Public LapPointUnchecked As Feature = NewPoint("Lap Points (Unchecked)", Color.FromArgb(0, 255, 255), 24, 1, False)
    Public CalibrationPoint As Feature = NewPoint("Calibration Points", Color.FromArgb(0, 255, 0), 24, 3, True)
    Public Circle As Feature = NewPoint("Circles", Color.FromArgb(255, 0, 255), 24, 3, True)
    Public PlaybackPoint As Feature = NewPointColorless("Playback Points", 255, 16, 3, False)
    Public TrackPoint As Feature = NewPointLabelless("Track Points", Color.FromArgb(0, 0, 255), 8, 0)
    Public MeasuringLine As Feature = NewLine("Measuring Line", Color.FromArgb(255, 0, 0), 2)
    Public MapShading As Feature = NewShading("Map Shading", Color.FromArgb(64, 0, 0, 0))
    Public GraphLapBar As Feature = NewLine("Graph Lap Bars", Color.FromArgb(0, 255, 255), 3)
    Public GraphGridLine As Feature = NewLine("Graph Grid Lines", Color.FromArgb(64, 0, 0, 0), 1)
    Public GraphSelection As Feature = NewShading("Graph Selection", Color.FromArgb(128, 0, 0, 0))
    Public GraphBackground As Feature = NewBackground("Graph Background", Color.FromArgb(192, 192, 192))

    ''' <summary>
    ''' Used after a whole string is loaded, so both forms refresh everything at once.
    ''' </summary>
    Private Sub AllDisplaySettingsChanged()

        frmDisplaySettings.SettingsChanged()
        frmMain.AllDisplaySettingsChanged()

    End Sub

    ' Methods called individually for different types of settings when those settings change.
    Private Sub MapShadingChanged()

        frmDisplaySettings.SettingsChanged()
        frmMain.MapShadingChanged()

    End Sub
    Private Sub TrackGraphColorsChanged()

        frmDisplaySettings.SettingsChanged()
        frmMain.TrackGraphColorsChanged()

    End Sub
    Private Sub FeaturesChanged()

        frmDisplaySettings.SettingsChanged()
        frmMain.FeaturesChanged()

    End Sub
    ''' <summary>
    ''' Only the settings form is refreshed; no main-form method is called for this list.
    ''' </summary>
    Private Sub NewTrackColorsChanged()

        frmDisplaySettings.SettingsChanged()

    End Sub

End Class

''' <summary>
''' Stores one drawable element's color with alpha, its size, width and labels flag, plus which of
''' these its type exposes for editing. Values change through Load or through bound controls, and
''' each control edit raises SettingChanged.
''' </summary>
Public Class Feature
    Implements DisplaySetting

    Private varHasColor As Boolean
    Private varHasSize As Boolean
    Private varHasWidth As Boolean
    Private varHasLabels As Boolean
    Private varHasOpacity As Boolean

    ''' <summary>
    ''' Stores every value regardless of type; the Has flags only mark which values apply, so a Line
    ''' keeps Size 0 and reports HasSize False. A type outside the listed cases leaves every flag
    ''' False.
    ''' </summary>
    Public Sub New(ByRef Name As String, ByRef Type As FeatureType, ByRef Color As Color, _
                            ByRef Size As Single, ByRef Width As Single, ByRef Labels As Boolean)

        varName = Name
        varColor = Color
        varSize = Size
        varWidth = Width
        varLabels = Labels
        Select Case Type
            Case FeatureType.Point
                varHasColor = True : varHasSize = True : varHasWidth = True : varHasLabels = True : varHasOpacity = True
            Case FeatureType.PointColorless
                varHasColor = False : varHasSize = True : varHasWidth = True : varHasLabels = True : varHasOpacity = True
            Case FeatureType.PointLabelless
                varHasColor = True : varHasSize = True : varHasWidth = True : varHasLabels = False : varHasOpacity = True
            Case FeatureType.Line
                varHasColor = True : varHasSize = False : varHasWidth = True : varHasLabels = False : varHasOpacity = True
            Case FeatureType.LineColorless
                varHasColor = False : varHasSize = False : varHasWidth = True : varHasLabels = False : varHasOpacity = True
            Case FeatureType.Shading
                varHasColor = True : varHasSize = False : varHasWidth = False : varHasLabels = False : varHasOpacity = True
            Case FeatureType.Background
                varHasColor = True : varHasSize = False : varHasWidth = False : varHasLabels = False : varHasOpacity = False
        End Select

    End Sub

    ' Interface for loading settings from and saving settings to text files.
    Public Sub Load(ByRef Setting As String) Implements DisplaySetting.Load
        ' Expects seven comma-separated fields in the order Save writes them: alpha, red, green,
        ' blue, size, width, labels. Too few fields cause an index error, and Color.FromArgb
        ' throws for a channel outside 0 to 255, which makes DisplaySettings restore its snapshot.
        ' Size and width pass through PixelLength, so zero or negative lengths become 0. Controls
        ' are refreshed but no SettingChanged is raised.
        Dim Parameters() As String = Setting.Split(","c)
        varColor = Color.FromArgb(ParseInteger(Trim(Parameters(0))), ParseInteger(Trim(Parameters(1))), _
                                  ParseInteger(Trim(Parameters(2))), ParseInteger(Trim(Parameters(3))))
        varSize = PixelLength(ParseSingle(Trim(Parameters(4))))
        varWidth = PixelLength(ParseSingle(Trim(Parameters(5))))
        varLabels = ParseBoolean(Trim(Parameters(6)))
        UpdateControls()
    End Sub
    Public Function Save() As String Implements DisplaySetting.Save
        ' Alpha is written before red, green and blue, matching the order Load reads.
        Return varName & ": " & EncodeInteger(varColor.A) & ", " & EncodeInteger(varColor.R) & ", " & _
                EncodeInteger(varColor.G) & ", " & EncodeInteger(varColor.B) & ", " & _
                EncodeSingle(varSize) & ", " & EncodeSingle(varWidth) & ", " & EncodeBoolean(varLabels)
    End Function

    ''' <summary>
    ''' Copies stored values into whichever controls are bound; unbound ones are Nothing and are
    ''' skipped. UpdatingControls stays True so the handlers fired by these assignments exit early
    ''' instead of writing values back and raising SettingChanged. The button shows the color at
    ''' full opacity because alpha is shown on the trackbar, and a width of 0 shows as an empty box.
    ''' </summary>
    Public Sub UpdateControls()

        UpdatingControls = True
        If Not IsNothing(btnColor) Then btnColor.BackColor = OpaqueColor
        If Not IsNothing(txtSize) Then txtSize.Text = Size.ToString
        If Not IsNothing(txtWidth) Then txtWidth.Text = IIf(Width = 0, "", Width.ToString)
        If Not IsNothing(chkLabels) Then chkLabels.Checked = Labels
        If Not IsNothing(tbrOpacity) Then tbrOpacity.Value = Opacity
        UpdatingControls = False

    End Sub
    ''' <summary>
    ''' True only while UpdateControls is writing to controls.
    ''' </summary>
    Private UpdatingControls As Boolean

    Public WithEvents btnColor As Windows.Forms.Button
    ''' <summary>
    ''' Opens the main form's shared color dialog on the current color. On OK only red, green and
    ''' blue are replaced and the existing alpha is kept, so a shading at alpha 64 stays at 64.
    ''' </summary>
    Private Sub btnColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColor.Click

        If UpdatingControls Then Exit Sub
        frmMain.ColorDialog1.Color = btnColor.BackColor
        If frmMain.ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            btnColor.BackColor = frmMain.ColorDialog1.Color
            varColor = Color.FromArgb(varColor.A, btnColor.BackColor.R, btnColor.BackColor.G, btnColor.BackColor.B)
            RaiseEvent SettingChanged()
        End If

    End Sub

    Public WithEvents txtSize As TextBox
    Private Sub txtSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSize.TextChanged

        If UpdatingControls Then Exit Sub
        ' Text that PixelLength rejects, such as an empty box or "-5", sets the size to 0 while
        ' the box keeps its text; the event is raised on every keystroke.
        varSize = PixelLength(txtSize.Text)
        RaiseEvent SettingChanged()

    End Sub

    Public WithEvents txtWidth As TextBox
    Private Sub txtWidth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWidth.TextChanged

        If UpdatingControls Then Exit Sub
        ' Follows the same rule as size: an empty box gives width 0, which UpdateControls shows
        ' again as empty.
        varWidth = PixelLength(txtWidth.Text)
        RaiseEvent SettingChanged()

    End Sub

    Public WithEvents chkLabels As CheckBox
    Private Sub chkLabels_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLabels.CheckedChanged

        If UpdatingControls Then Exit Sub
        varLabels = chkLabels.Checked
        RaiseEvent SettingChanged()

    End Sub

    Public WithEvents tbrOpacity As TrackBar
    Private Sub tbrOpacity_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrOpacity.Scroll

        If UpdatingControls Then Exit Sub
        ' Only the alpha changes; red, green and blue are kept.
        varColor = Color.FromArgb(tbrOpacity.Value, varColor.R, varColor.G, varColor.B)
        RaiseEvent SettingChanged()

    End Sub

    Public Event SettingChanged As DisplaySetting.SettingChangedEventHandler Implements DisplaySetting.SettingChanged

    Private varName As String
    Private varColor As Color
    Private varSize As Single
    Private varWidth As Single
    Private varLabels As Boolean

    ''' <summary>
    ''' Accepts text or a number and returns it as a Single when it is numeric and strictly between
    ''' 0 and 1,000,000, otherwise 0. So "2.5" gives 2.5, while "0", "-3", "abc" or "" give 0.
    ''' IsNumeric is checked first, so CDbl is reached only for convertible values.
    ''' </summary>
    Private Function PixelLength(ByRef Length As Object) As Single
        PixelLength = 0
        If IsNumeric(Length) AndAlso (CDbl(Length) > 0 And CDbl(Length) < 1000000) Then
            Return CSng(Length)
        End If
    End Function

    ''' <summary>
    ''' Always True for this class, which lets code holding a DisplaySetting tell a Feature apart
    ''' from other implementations.
    ''' </summary>
    ReadOnly Property IsFeature() As Boolean Implements DisplaySetting.IsFeature
        Get
            Return True
        End Get
    End Property
    ReadOnly Property Name() As String
        Get
            Return varName
        End Get
    End Property
    ReadOnly Property Color() As Color
        Get
            Return varColor
        End Get
    End Property
    ReadOnly Property Size() As Single
        Get
            Return varSize
        End Get
    End Property
    ReadOnly Property Width() As Single
        Get
            Return varWidth
        End Get
    End Property
    ReadOnly Property Labels() As Boolean
        Get
            Return varLabels
        End Get
    End Property
    ''' <summary>
    ''' Opacity is the alpha channel, from 0 to 255; OpaqueColor is the same color with alpha forced
    ''' to 255.
    ''' </summary>
    ReadOnly Property Opacity() As Integer
        Get
            Return varColor.A
        End Get
    End Property
    ReadOnly Property OpaqueColor() As Color
        Get
            Return Color.FromArgb(varColor.R, varColor.G, varColor.B)
        End Get
    End Property
    ReadOnly Property HasColor() As Boolean
        Get
            Return varHasColor
        End Get
    End Property
    ReadOnly Property HasSize() As Boolean
        Get
            Return varHasSize
        End Get
    End Property
    ReadOnly Property HasWidth() As Boolean
        Get
            Return varHasWidth
        End Get
    End Property
    ReadOnly Property HasLabels() As Boolean
        Get
            Return varHasLabels
        End Get
    End Property
    ReadOnly Property HasOpacity() As Boolean
        Get
            Return varHasOpacity
        End Get
    End Property

    ''' <summary>
    ''' The constructor uses the type to choose which of color, size, width, labels and opacity a
    ''' feature exposes. Values count up from 401 for Point to 407 for Background.
    ''' </summary>
    Enum FeatureType
        Point = 401
        PointColorless
        PointLabelless
        Line
        LineColorless
        Shading
        Background
    End Enum

End Class
