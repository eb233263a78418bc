''' <summary>
''' Describes one track found in a file so that it can be listed and picked: the file path, its type
''' and format version, and the track's name, date and number within the file. CompareTo orders
''' listings by path ignoring case, then by date, then by track number; Nothing sorts first.
''' ToString and NameForTrack show the file name after the last separator followed by the track
''' name, and ToString adds the local date.
''' </summary>
Public Class TrackListing
    Implements IComparable(Of TrackListing)

    Public File, FileType As String
    Public FileVersion As Integer
    Public TrackName As String
    Public TrackDate As Date
    Public TrackNumber As Integer

    Public Sub New(ByRef AssignedFile As String,
                   ByRef AssignedFileType As String,
                   ByRef AssignedFileVersion As Integer,
                   ByRef AssignedTrackName As String,
                   ByRef AssignedTrackDate As Date,
                   ByRef AssignedTrackNumber As Integer)
        File = AssignedFile
        FileType = AssignedFileType
        FileVersion = AssignedFileVersion
        TrackName = AssignedTrackName
        TrackDate = AssignedTrackDate
        TrackNumber = AssignedTrackNumber
    End Sub

    Public Function CompareTo(other As TrackListing) As Integer Implements IComparable(Of TrackListing).CompareTo
        If IsNothing(other) Then Return 1
        Dim CompareToReturn As Integer = String.Compare(File, other.File, StringComparison.OrdinalIgnoreCase)
        If CompareToReturn = 0 Then
            ' Both dates are converted to UTC before comparing, so a local and a UTC value for the
            ' same moment compare equal.
            CompareToReturn = TrackDate.ToUniversalTime.CompareTo(other.TrackDate.ToUniversalTime)
            If CompareToReturn = 0 Then
                CompareToReturn = TrackNumber.CompareTo(other.TrackNumber)
            End If
        End If
        Return CompareToReturn
    End Function

    Public Overrides Function ToString() As String
        ' Shows only the part of the path after the last directory separator. InStrRev returns 0 when there
        ' is none, so the whole path is kept.
        Return Mid(File, InStrRev(File, IO.Path.DirectorySeparatorChar) + 1) & " > " & TrackName & " (" & EncodeDateTime(TrackDate.ToLocalTime, "yyyy-MM-dd HH:mm:ss") & ")"
    End Function

    Public Function NameForTrack() As String
        Return Mid(File, InStrRev(File, IO.Path.DirectorySeparatorChar) + 1) & " > " & TrackName
    End Function

End Class
