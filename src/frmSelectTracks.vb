' Lets the user pick tracks from one or more track files and loads the chosen ones into the main
' form. LoadFiles reads each file only far enough to list its tracks. A first line of exactly
' "OGPS File" selects the line-based reader; any other file is read as XML, and its root element
' decides between TCX and GPX. Each track becomes a TrackListing holding the file, format,
' version, name, start time and position in the file, and the listings are sorted into the list
' box. LoadTrack later reopens the file and uses that position to skip back to the same track, so
' both methods must skip the same records for each format and version.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml

Public Class frmSelectTracks
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Resetting the form's DialogResult to None keeps the modal dialog open, so the user can
        ' make a selection and press OK again.
        If lstTracks.SelectedItems.Count = 0 Then
            MsgBox("No tracks selected")
            DialogResult = Windows.Forms.DialogResult.None
        Else
            LoadSelectedTracks()
        End If
    End Sub
    ''' <summary>
    ''' Files is only read, although it is passed ByRef. A file that throws partway through shows
    ''' one message and the loop moves on to the next file. Listings already added from the failed
    ''' file stay in the list.
    ''' </summary>
    Public Sub LoadFiles(ByRef Files() As String)
        Dim readTracks As Boolean
        Dim File As String
        Dim version As Integer
        Dim versionLine As String
        Dim lineReader As System.IO.StreamReader = Nothing
        Dim xmlReader As XmlReader = Nothing
        Dim xmlReader1 As XmlReader = Nothing

        Dim trackName As String

        Dim trackNumber As Integer
        Dim pointCount As Integer
        Dim startDateTime As DateTime
        Dim trackListings As New List(Of TrackListing)

        Dim trackCount As Integer

        Dim recordNumber As Integer
        Dim subRecordNumber As Integer

        lstTracks.Items.Clear()
        For Each File In Files
            Try
                lineReader = My.Computer.FileSystem.OpenTextFileReader(File)
                ' The reader is already open here. The Else branch closes it before the same file
                ' is reopened as XML.
                If lineReader.ReadLine = "OGPS File" Then
                    ' readTracks turns False only when the user declines a file with an unknown
                    ' version.
                    readTracks = True
                    versionLine = lineReader.ReadLine
                    If versionLine = "File format version: 1" Then
                        version = 1
                    ElseIf versionLine = "File format version: 2" Then
                        version = 2
                    ElseIf versionLine = "File format version: 3" Then
                        version = 3
                    ElseIf versionLine = "File format version: 4" Then
                        version = 4
                    Else
                        ' An unrecognised version line counts as newer than any known one. With
                        ' Integer.MaxValue, every ">=" test below is true and every "<=" test is
                        ' false, so the file is read with the version 4 layout.
                        If MsgBox("The file """ & File & """ appears to have been created by a later version of this program. Attempt to open anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then readTracks = False
                        version = Integer.MaxValue
                    End If
                    If readTracks Then
                        lineReader.ReadLine()
                        ' Versions 1 to 3 have one extra header line. LoadTrack skips the same line,
                        ' so the two skips must stay in step.
                        If version <= 3 Then lineReader.ReadLine()
                        ' Each calibration point takes six lines.
                        For recordNumber = 1 To ParseInteger(lineReader.ReadLine)
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                        Next recordNumber
                        ' Each circle takes three lines from version 3 on and two lines before
                        ' that.
                        For recordNumber = 1 To ParseInteger(lineReader.ReadLine)
                            If version >= 3 Then lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                        Next recordNumber
                        ' Version 3 and later store a track count. Earlier versions store only a
                        ' Boolean for whether a track exists, so those files hold at most one
                        ' track.
                        If version >= 3 Then
                            trackCount = ParseInteger(lineReader.ReadLine)
                        Else
                            If ParseBoolean(lineReader.ReadLine) Then
                                trackCount = 1
                            Else
                                trackCount = 0
                            End If
                        End If
                        ' trackNumber is stored in the listing so that LoadTrack can skip
                        ' trackNumber - 1 tracks to reach this one.
                        For trackNumber = 1 To trackCount
                            ' From version 4 on each track starts with its name plus two more
                            ' lines. Older tracks are named by their position, for example "Track
                            ' 2".
                            If version >= 4 Then
                                trackName = lineReader.ReadLine
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                            Else
                                trackName = "Track " & EncodeInteger(trackNumber)
                            End If
                            ' Versions 1 and 2 have four more lines and a counted block of
                            ' four-line records before the points. The loop starts at 0, so a
                            ' stored count of 2 skips three records, which is 12 lines.
                            If version <= 2 Then
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                For subRecordNumber = 0 To ParseInteger(lineReader.ReadLine)
                                    lineReader.ReadLine()
                                    lineReader.ReadLine()
                                    lineReader.ReadLine()
                                    lineReader.ReadLine()
                                Next subRecordNumber
                            End If
                            ' pointCount is the number of six-line point records. The first line of
                            ' the first record is the track's start time.
                            pointCount = ParseInteger(lineReader.ReadLine)
                            startDateTime = ParseDateTime(lineReader.ReadLine)
                            trackListings.Add(New TrackListing(File, "OGPS", version, trackName, startDateTime, trackNumber))
                            ' These five lines finish the first point record, whose first line was
                            ' the start time. The loop from 2 then skips the other pointCount - 1
                            ' records. For a pointCount of 3 that is 5 + 12 lines. For a count of
                            ' 0 or 1 the loop does not run, but the first record's six lines are
                            ' still read.
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            For subRecordNumber = 2 To pointCount
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                            Next subRecordNumber
                        Next trackNumber
                    End If
                Else
                    ' If the root element is neither TrainingCenterDatabase nor gpx, the file adds
                    ' no listings and shows no message.
                    lineReader.Close()
                    xmlReader = XmlReader.Create(File)
                    xmlReader.MoveToContent()
                    Select Case xmlReader.Name
                        Case "TrainingCenterDatabase"
                            ' TCX activities are numbered from 1 in document order. Each one is
                            ' named by its Sport attribute with line breaks removed, and its start
                            ' time comes from the first Id element after it.
                            trackNumber = 1
                            Do While xmlReader.ReadToFollowing("Activity")
                                trackName = xmlReader.GetAttribute("Sport")
                                trackName = trackName.Replace(vbCr, "").Replace(vbLf, "")
                                xmlReader.ReadToDescendant("Id")
                                ' Read moves from the Id element onto its text node, so Value
                                ' holds the timestamp text.
                                xmlReader.Read()
                                startDateTime = ParseDateTime(xmlReader.Value)
                                trackListings.Add(New TrackListing(File, "TCX", Nothing, trackName, startDateTime, trackNumber))
                                trackNumber += 1
                            Loop
                        Case "gpx"
                            trackNumber = 1
                            Do While xmlReader.ReadToFollowing("trk")
                                ' ReadSubtree keeps the name and time searches inside this trk
                                ' element, so they cannot pick up values from a later track.
                                ' Closing the subtree reader at the end of each pass moves the
                                ' outer reader past this trk.
                                xmlReader1 = xmlReader.ReadSubtree
                                xmlReader1.MoveToContent()
                                ' MoveToContent puts the subtree reader on trk, then Read and
                                ' MoveToContent step to its first child element, skipping
                                ' whitespace. A name element is used only when it is that first
                                ' child.
                                xmlReader1.Read()
                                xmlReader1.MoveToContent()
                                If xmlReader1.Name = "name" Then
                                    xmlReader1.Read()
                                    trackName = xmlReader1.Value
                                    trackName = trackName.Replace(vbCr, "").Replace(vbLf, "")
                                Else
                                    trackName = "Track " & EncodeInteger(trackNumber)
                                End If
                                ' A track with no time element is not listed, but still uses up a
                                ' number, because LoadTrack counts every trk to find the track.
                                If xmlReader1.ReadToFollowing("time") Then
                                    xmlReader1.Read()
                                    startDateTime = ParseDateTime(xmlReader1.Value)
                                    trackListings.Add(New TrackListing(File, "GPX", Nothing, trackName, startDateTime, trackNumber))
                                End If
                                trackNumber += 1
                                xmlReader1.Close()
                            Loop
                    End Select
                End If
            Catch
                MsgBox("Error parsing track file: " & File)
            Finally
                ' Each Close has its own Try because a reader may be Nothing for this file's
                ' format or left over from an earlier file. An exception from one Close is
                ' swallowed so that the remaining readers are still closed.
                Try
                    lineReader.Close()
                Catch
                End Try
                Try
                    xmlReader1.Close()
                Catch
                End Try
                Try
                    xmlReader.Close()
                Catch
                End Try
            End Try
        Next File
        ' Listings from all files are sorted together, using TrackListing's own comparison, before
        ' they are added to the list box.
        trackListings.Sort()
        lstTracks.Items.AddRange(trackListings.ToArray)

        ' A single listing is loaded at once and the dialog is not shown. Otherwise ShowDialog
        ' blocks until the user closes the form, and the OK handler does the loading. With no
        ' listings at all, the empty dialog is still shown.
        If lstTracks.Items.Count = 1 Then
            lstTracks.SelectedIndex = 0
            LoadSelectedTracks()
        Else
            Text = "Select Track(s)"
            lstTracks.Select()
            ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Each selected listing is loaded in turn and changes the caption as it goes. The main form is
    ''' then asked to update once for the whole batch.
    ''' </summary>
    Private Sub LoadSelectedTracks()
        Dim listing As TrackListing
        For Each listing In lstTracks.SelectedItems
            LoadTrack(listing)
        Next
        Text = "Loading tracks..."
        frmMain.UpdateTracks()
    End Sub

    ''' <summary>
    ''' Reopens the listing's file, moves forward to its track by position and feeds that track's
    ''' laps and points into a new Track. An exception stops reading but keeps whatever was already
    ''' added. The partial track is still offered to ProcessTrack, and the error message appears
    ''' only after that.
    ''' </summary>
    Private Sub LoadTrack(ByRef TrackListing As TrackListing)
        Dim trackRead As Boolean
        ' Variables used for processing a track from file.
        Dim lineReader As System.IO.StreamReader = Nothing
        Dim recordNumber As Integer
        Dim subRecordNumber As Integer
        Dim latitude As Double
        Dim longitude As Double
        Dim elevation As Double
        Dim heartRate As Double
        Dim dateTime As DateTime

        ' Variables used for processing an xml file.
        Dim xmlReader As XmlReader = Nothing
        Dim xmlReader1 As XmlReader = Nothing
        Dim xmlReader2 As XmlReader = Nothing
        Dim xmlReader3 As XmlReader = Nothing

        Text = "Loading: " & TrackListing.ToString()

        ' Create object to store data.
        Dim myTrack As New Track

        Try
            Select Case TrackListing.FileType
                Case "OGPS"
                    ' Create a new stream reader object.
                    lineReader = My.Computer.FileSystem.OpenTextFileReader(TrackListing.File)

                    ' Calibration points
                    lineReader.ReadLine()
                    ' These two reads pass the version line and the header line after it; the read
                    ' above passed the "OGPS File" line. The stored FileVersion replaces the
                    ' version line, so an unknown version behaves as Integer.MaxValue did in
                    ' LoadFiles.
                    lineReader.ReadLine()
                    lineReader.ReadLine()
                    If TrackListing.FileVersion <= 3 Then lineReader.ReadLine()
                    For recordNumber = 1 To ParseInteger(lineReader.ReadLine)
                        lineReader.ReadLine()
                        lineReader.ReadLine()
                        lineReader.ReadLine()
                        lineReader.ReadLine()
                        lineReader.ReadLine()
                        lineReader.ReadLine()
                    Next recordNumber

                    ' Circles
                    For recordNumber = 1 To ParseInteger(lineReader.ReadLine)
                        If TrackListing.FileVersion >= 3 Then lineReader.ReadLine()
                        lineReader.ReadLine()
                        lineReader.ReadLine()
                    Next recordNumber

                    ' Number of tracks
                    lineReader.ReadLine()

                    ' Skip the preceding tracks.
                    For recordNumber = 1 To TrackListing.TrackNumber - 1
                        ' Version 4 tracks have three leading lines, which hold the name.
                        If TrackListing.FileVersion >= 4 Then
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                        End If
                        If TrackListing.FileVersion <= 2 Then
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            ' As in LoadFiles, this loop starts at 0, so it skips one more
                            ' four-line record than the stored count.
                            For subRecordNumber = 0 To ParseInteger(lineReader.ReadLine)
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                                lineReader.ReadLine()
                            Next subRecordNumber
                        End If
                        ' For a count of at least 1, this matches LoadFiles: the count line, then
                        ' six lines for each point record. LoadFiles reads the same records as the
                        ' start-time line plus five more, then six lines for each remaining
                        ' record.
                        For subRecordNumber = 1 To ParseInteger(lineReader.ReadLine)
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                            lineReader.ReadLine()
                        Next subRecordNumber
                    Next recordNumber

                    ' The reader now sits at the start of the chosen track, before its version 4
                    ' name lines or its version 1–2 extra block. OpenTrack continues reading from
                    ' there using the file version.
                    myTrack.OpenTrack(lineReader, TrackListing.FileVersion)
                Case "TCX"
                    ' Create a new xml reader object.
                    xmlReader = XmlReader.Create(TrackListing.File)
                    ' ReadToFollowing is called TrackNumber times, which leaves the reader on the
                    ' chosen Activity. The numbering matches LoadFiles because both count every
                    ' Activity element in document order.
                    For recordNumber = 1 To TrackListing.TrackNumber

                        xmlReader.ReadToFollowing("Activity")
                    Next recordNumber

                    ' The subtree reader keeps the Lap search inside this activity, so laps from
                    ' later activities are never read.
                    xmlReader1 = xmlReader.ReadSubtree
                    Do While xmlReader1.ReadToFollowing("Lap")
                        ' The lap is started from the StartTime attribute before any of its
                        ' trackpoints are added.
                        myTrack.AddLap(ParseDateTime(xmlReader1.GetAttribute("StartTime")))
                        xmlReader2 = xmlReader1.ReadSubtree

                        Do While xmlReader2.ReadToFollowing("Trackpoint")
                            xmlReader3 = xmlReader2.ReadSubtree

                            xmlReader3.ReadToDescendant("Time")
                            xmlReader3.Read()
                            dateTime = ParseDateTime(xmlReader3.Value)
                            ' This Read steps past the time text before ReadToNextSibling looks
                            ' for a Position element.
                            xmlReader3.Read()

                            ' Trackpoints without a Position are dropped. A missing altitude or
                            ' heart rate is stored as 0. ReadToFollowing only moves forward within
                            ' this trackpoint, so AltitudeMeters and HeartRateBpm are found only
                            ' when they come after LongitudeDegrees.
                            If xmlReader3.ReadToNextSibling("Position") Then
                                xmlReader3.ReadToDescendant("LatitudeDegrees")
                                xmlReader3.Read()
                                latitude = ParseDouble(xmlReader3.Value)
                                xmlReader3.ReadToFollowing("LongitudeDegrees")
                                xmlReader3.Read()
                                longitude = ParseDouble(xmlReader3.Value)
                                If xmlReader3.ReadToFollowing("AltitudeMeters") Then
                                    xmlReader3.Read()
                                    elevation = ParseDouble(xmlReader3.Value)
                                Else
                                    elevation = 0
                                End If
                                If xmlReader3.ReadToFollowing("HeartRateBpm") Then
                                    xmlReader3.ReadToDescendant("Value")
                                    xmlReader3.Read()
                                    heartRate = ParseDouble(xmlReader3.Value)
                                Else
                                    heartRate = 0
                                End If
                                myTrack.AddTrackPoint(dateTime, latitude, longitude, elevation, heartRate, False)
                            End If

                            xmlReader3.Close()
                        Loop
                        xmlReader2.Close()
                    Loop
                    xmlReader1.Close()
                Case "GPX"
                    ' Create a new xml reader object.
                    xmlReader = XmlReader.Create(TrackListing.File)
                    ' Every wpt element in the file becomes a lap at its time, not only the
                    ' waypoints of the chosen track. A waypoint without a time adds nothing. The
                    ' file is then reopened because XmlReader only reads forward and cannot return
                    ' to the tracks.
                    Do While xmlReader.ReadToFollowing("wpt")
                        xmlReader1 = xmlReader.ReadSubtree
                        If xmlReader1.ReadToFollowing("time") Then
                            xmlReader1.Read()
                            myTrack.AddLap(ParseDateTime(xmlReader1.Value))
                        End If
                        xmlReader1.Close()
                    Loop
                    xmlReader.Close()

                    xmlReader = XmlReader.Create(TrackListing.File)
                    ' trk elements are counted the same way as in LoadFiles, including tracks that
                    ' were not listed because they had no time, so TrackNumber lands on the right
                    ' trk.
                    For recordNumber = 1 To TrackListing.TrackNumber
                        xmlReader.ReadToFollowing("trk")
                    Next recordNumber
                    xmlReader1 = xmlReader.ReadSubtree
                    Do While xmlReader1.ReadToFollowing("trkpt")
                        ' Latitude and longitude come from the trkpt attributes. Within the point,
                        ' ele is searched for before time, both in document order. A missing
                        ' elevation becomes 0, a point with no time element is skipped, and heart
                        ' rate is always 0 for GPX.
                        latitude = ParseDouble(xmlReader1.GetAttribute("lat"))
                        longitude = ParseDouble(xmlReader1.GetAttribute("lon"))
                        xmlReader2 = xmlReader1.ReadSubtree
                        If xmlReader2.ReadToFollowing("ele") Then
                            xmlReader2.Read()
                            elevation = ParseDouble(xmlReader2.Value)
                        Else
                            elevation = 0
                        End If
                        If xmlReader2.ReadToFollowing("time") Then
                            xmlReader2.Read()
                            dateTime = ParseDateTime(xmlReader2.Value)
                            myTrack.AddTrackPoint(dateTime, latitude, longitude, elevation, 0, False)
                        End If
                        xmlReader2.Close()
                    Loop
                    xmlReader1.Close()
            End Select
            ' trackRead becomes True only when the Select finishes without an exception. A
            ' FileType that matches no case also counts as read.
            trackRead = True

        Catch
            trackRead = False
        Finally
            ' Close the line reader.
            Try
                lineReader.Close()
            Catch
            End Try
            Try
                xmlReader3.Close()
            Catch
            End Try
            Try
                xmlReader2.Close()
            Catch
            End Try
            Try
                xmlReader1.Close()
            Catch
            End Try
            Try
                xmlReader.Close()
            Catch
            End Try
        End Try

        ' Add the track to the main form.
        If myTrack.ProcessTrack Then
            ' Adding a track changes the open OGPS document, so it is marked as unsaved.
            frmMain.OGPSFileSaved = False
            frmMain.AddTrack(myTrack, TrackListing.NameForTrack)
        End If

        ' The error is reported after any partial track has already been offered to the main form.
        If Not trackRead Then
            MsgBox("Error loading track: " & TrackListing.ToString)
        End If

    End Sub
End Class
