#Region "Standard Imports"
Imports System.Math
Imports System.Collections.Generic
Imports System.Drawing.Drawing2D
#End Region
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure MyBase.Dispose runs even if disposing the component
        ' container throws. Without it, the form's own window resources would not be released.
        Try
            ' The components container is released only when disposing is True. It stays Nothing
            ' when the designer has added no components to it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TrackMoveUpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrackMoveDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrackChangeColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrackDeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrackRenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrackViewOnMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowTrackListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UncheckedTracksVisibleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UncheckedTracksClickableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CheckAllTracksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UncheckAllTracksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReassignTrackColorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearMapImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConsiderHighlightedTrackToBeCheckedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisplaySettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MeasuringToolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutOGPSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboPlaybackSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cboGraphMeasurement As System.Windows.Forms.ToolStripComboBox

#Region "Declarations"
    ' Drawing Declarations
    Public Display As DisplaySettings
    ''' <summary>
    ''' These fonts and the brush are created once per form and reused across drawing. Drawing code
    ''' must not dispose them, or later painting would use disposed objects.
    ''' </summary>
    Private FeatureTextFont As New Font("Arial", 14)
    Private GraphTextFont As New Font("Arial", 12)
    ''' <summary>
    ''' Alpha 255 with red, green and blue all at 0 gives opaque black.
    ''' </summary>
    Private GraphTextBrush As SolidBrush = New SolidBrush(Color.FromArgb(255, 0, 0, 0))

    ' File Declarations
    Private OGPSFile As String
    Public OGPSFileSaved As Boolean
    Private MapImageFile As String
    Private MapImageLoaded As Boolean                           ' Was valid map image successfully loaded?
    Private bmpMapImage As Bitmap                               ' Bitmap image of topographic map
    Private bmpShadedMapImage As Bitmap                         ' Bitmap image of shaded topographic map
    Private BackgroundColor As Color                            ' Color representing background color on which grid is drawn
    Private ExportImageFormat As String                         ' "PNG", "GIF", "JPG"

    ' Track Declarations
    Private Track() As Track                                    ' 1-dimensional list of gpx tracks
    ''' <summary>
    ''' The count is kept separately from the Track() array. Adding or removing a track has to
    ''' update both so they stay in step.
    ''' </summary>
    Private Tracks As Integer                                   ' Total number of gpx tracks
    Private ActiveTrack As Integer                              ' Track listed in track tab and currently highlighted
    ''' <summary>
    ''' These lists hold track numbers rather than Track objects. Entries must be updated whenever
    ''' tracks are deleted or reordered.
    ''' </summary>
    Private VisibleTracks As New List(Of Integer)               ' List of tracks to use in playback
    Private ClickableTracks As New List(Of Integer)             ' List of tracks that can be clicked on in Track tab
    Private ConsiderHighlightedTrackToBeChecked As Boolean      ' Consider the highlighted track (in track list) to be checked
    Private NewTracks As Boolean                                ' Track data was just loaded; don't store values from form
    Private ReplacingTracks As Boolean
    Private UpdatingTrackLists As Boolean
    Private TrackMeasurement As MeasurementEnum
    Private GraphMeasurement As MeasurementEnum
    ''' <summary>
    ''' Each DataRange is created with the measurement it describes, so every colouring or graph
    ''' measurement has its own range.
    ''' </summary>
    Private TrackNumberRange As New DataRange(MeasurementEnum.Track)
    Private SpeedRange As New DataRange(MeasurementEnum.Speed)
    Private PointSpeedRange As New DataRange(MeasurementEnum.PointSpeed)
    Private ElevationRange As New DataRange(MeasurementEnum.Elevation)
    Private HeartRateRange As New DataRange(MeasurementEnum.HeartRate)

    ' Calibration Declarations
    Private Calibration() As CalibrationPoint                   ' 1-dimensional list of points for calibration
    ''' <summary>
    ''' The count is kept separately from the Calibration() array, and both have to be updated
    ''' together.
    ''' </summary>
    Private CalibrationPoints As Integer                        ' Total number of calibration points
    Private WeightCalibration As WeightCalibration              ' Object containing weighted-average calibration values
    Private CalibrationSelected As Integer                      ' Calibration point selected for editing in calibration tab
    Private OriginalX As String
    Private OriginalY As String

    ' Circle Declarations
    Private Circle() As CircleStructure                         ' 1-dimensional list of circles
    ''' <summary>
    ''' The count is kept separately from the Circle() array, and both have to be updated together.
    ''' </summary>
    Private Circles As Integer                                  ' Total number of circles
    Private CircleDown As Integer                               ' Circle that has a resize arrow under mouse

    ' Playback Declarations
    Private PlaybackSpeed As Double                         ' Course seconds per real-life second
    Private MassStart As Boolean                                ' Start each track at beginning of .ogps file (mass start) or when individual track start time is reached
    Private DrewPicture As Boolean                              ' Boolean value indicating whether picture was properly drawn in the playback picture box
    ''' <summary>
    ''' Playback and course-time positions are measured from this instant.
    ''' </summary>
    Private ReferenceTime As Date                               ' Earliest time in all tracks; beginning of playback time

    ' Edit Point Declarations
    Private PointDown As Integer                                ' Point with mouse pointer under it and ready to be dragged
    Private PointUp As Integer                                  ' Last point clicked on
    Private SelectingTrackTab As Boolean

    ' Graph declarations
    Private Const GraphHSpace As Integer = 48                   ' Width (pointing to text) of vertical axis labels and tick marks
    Private Const GraphVSpace As Integer = 24                   ' Height (pointing towards text) of horizontal axis labels and tick marks
    Private SelectedGraphType As GraphTypeEnum                  ' Graph type selected to draw
    Private GraphTimeOfDay As Boolean                           ' Using time of day instead of course time
    Private PlottingArea As RectangleF                          ' Dimensions of plotting area
    ''' <summary>
    ''' This is measured in seconds of time, not pixels. For example, 600 means the visible graph
    ''' spans ten minutes.
    ''' </summary>
    Private GraphLength As Double                               ' Horizontal length (in seconds) of visible graph area
    Private GraphLowDown As Double                              ' Lowest horizontal point of graph during mousedown
    Private GraphHighDown As Double                             ' Highest horizontal point of graph during mousedown
    Private GraphValueDown As Double                            ' Graph value at point where user clicked down
    Private Measuring As Boolean                                ' User is measuring
    Private DraggingMeasurement As Boolean                      ' User is clicked down and dragging measurement
    ''' <summary>
    ''' Unlike VisibleTracks and ClickableTracks, this list has no New here. Until something assigns
    ''' it, it is Nothing, so code that reads it must create it or check for Nothing first.
    ''' </summary>
    Public MeasuringPoints As List(Of PointF)                   ' Beginning and end measuring point

#End Region

    ''' <summary>
    ''' InitializeComponent must run before any control field is read. Until it does, every
    ''' WithEvents control below is Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
