' Lists the activities in a history XML file and loads the one the user picks into the main form.
' LoadFile must run first: it stores the file path in HistoryFile and adds one list entry per
' Activity, made of its Sport attribute and its Id time in local time. OK passes the chosen
' entry's text to LoadTrack. LoadTrack splits that text back into sport and time and scans the
' file again for the Activity whose Id formats to the same text. It then sends that activity's
' laps and positioned track points to frmMain, and hides the form only when the load succeeds.
Imports System.Xml
Imports OGPS.TypeConversion

Public Class frmSelectTrack
    ''' <summary>
    ''' Path set by LoadFile and reread by LoadTrack; it is unset until LoadFile has run.
    ''' </summary>
    Dim HistoryFile As String

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' SelectedIndex is -1 when nothing is chosen, and LoadTrack needs an entry it can split at
        ' its first space.
        If lstTracks.SelectedIndex = -1 Then
            MsgBox("No item selected")
            Exit Sub
        End If

        LoadTrack(lstTracks.Text)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub

    Public Sub LoadFile(ByRef File As String)
        Dim xr As XmlReader = Nothing

        Application.UseWaitCursor = True

        HistoryFile = File
        lstTracks.Items.Clear()

        Try
            ' Load tracks into listbox
            xr = XmlReader.Create(HistoryFile)
            Do While xr.ReadToFollowing("Activity")
                Dim Activity As String = xr.GetAttribute("Sport")

                xr.ReadToDescendant("Id")

                ' Read steps from the Id start tag onto its text node, whose Value is the
                ' timestamp.
                xr.Read()
                ' The entry is the Sport, one space and the local time, e.g. "Running 2010-05-01
                ' 08:00:00", and LoadTrack parses exactly this format back.
                lstTracks.Items.Add(Activity & " " & EncodeDateTime(ParseDateTime(xr.Value).ToLocalTime, "yyyy-MM-dd HH:mm:ss"))
            Loop
        Catch
            ' A read or parse error leaves the form hidden, with the list holding only the entries
            ' added before the error.
            Me.Hide()
            Application.UseWaitCursor = False

            MsgBox("Error parsing history file")
            Exit Sub
        Finally
            ' xr is still Nothing if XmlReader.Create threw, so Close is guarded.
            Try
                xr.Close()
            Catch
            End Try
        End Try

        Me.Show()

        ' A single activity is preselected so OK can be pressed straight away.
        If lstTracks.Items.Count = 1 Then
            lstTracks.SelectedIndex = 0
        End If

        Application.UseWaitCursor = False
    End Sub

    Private Sub LoadTrack(ByRef TrackName As String)
        Dim sSport As String
        Dim ActivityTime As String
        Dim sAltitude, sLatitude, sLongitude, sHR As Double
        Dim TrackTime As DateTime
        Dim xrMain As XmlReader = Nothing
        Dim xrActivity As XmlReader = Nothing
        Dim xrLap As XmlReader = Nothing
        Dim xrTrackPoint As XmlReader = Nothing
        Dim Success As Boolean

        Application.UseWaitCursor = True

        ' The old track is cleared before parsing, so after a failure frmMain holds only what was
        ' added before the error.
        frmMain.OGPSFileSaved = False
        frmMain.ClearTrack()

        Try
            Dim i As Integer

            ' Activity type and ID
            i = InStr(TrackName, " ")
            ' InStr is 1-based. For "Running 2010-05-01 08:00:00" it returns 8, so this gives
            ' "Running" and the next line gives the text after the space.
            sSport = TrackName.Substring(0, i - 1)
            ' Each Id is turned into local time text the way LoadFile lists it and matched against
            ' this, as local times in the hour repeated at the end of daylight saving have no
            ' single UTC time.
            ActivityTime = TrackName.Substring(i)

            xrMain = XmlReader.Create(HistoryFile)
            Do While xrMain.ReadToFollowing("Activity")
                If xrMain.GetAttribute("Sport") = sSport Then
                    ' ReadSubtree bounds the following searches to this Activity, so the Lap and
                    ' Trackpoint searches cannot run into the next one.
                    xrActivity = xrMain.ReadSubtree

                    ' Read Activity ID
                    xrActivity.ReadToDescendant("Id")
                    xrActivity.Read()

                    If EncodeDateTime(ParseDateTime(xrActivity.Value).ToLocalTime, "yyyy-MM-dd HH:mm:ss") = ActivityTime Then
                        ' This is the activity we're after, extract it
                        Do While xrActivity.ReadToFollowing("Lap")
                            frmMain.AddLap(ParseDateTime(xrActivity.GetAttribute("StartTime")))
                            xrLap = xrActivity.ReadSubtree

                            Do While xrLap.ReadToFollowing("Trackpoint")
                                xrTrackPoint = xrLap.ReadSubtree

                                ' Read track point time
                                xrTrackPoint.ReadToDescendant("Time")
                                xrTrackPoint.Read()
                                TrackTime = ParseDateTime(xrTrackPoint.Value)

                                ' See if track point has position
                                xrTrackPoint.Read()
                                ' The Read above moves off the time text so this search looks
                                ' among Time's siblings; a track point without Position is not
                                ' added at all.
                                If xrTrackPoint.ReadToNextSibling("Position") = True Then
                                    ' Read latitude
                                    xrTrackPoint.ReadToDescendant("LatitudeDegrees")
                                    xrTrackPoint.Read()
                                    sLatitude = ParseDouble(xrTrackPoint.Value)

                                    ' Read longitude
                                    xrTrackPoint.ReadToFollowing("LongitudeDegrees")
                                    xrTrackPoint.Read()
                                    sLongitude = ParseDouble(xrTrackPoint.Value)

                                    ' Read altitude
                                    If xrTrackPoint.ReadToFollowing("AltitudeMeters") = True Then
                                        xrTrackPoint.Read()
                                        sAltitude = ParseDouble(xrTrackPoint.Value)
                                    Else
                                        ' No altitude data, assume 0
                                        sAltitude = 0
                                    End If
                                    ' These searches stay inside the track point's subtree, so a
                                    ' missing element gives 0 rather than a value from the next
                                    ' point; they only move forward, so heart rate is searched for
                                    ' after the altitude search has finished.
                                    If xrTrackPoint.ReadToFollowing("HeartRateBpm") = True Then
                                        xrTrackPoint.ReadToDescendant("Value")
                                        xrTrackPoint.Read()
                                        sHR = ParseDouble(xrTrackPoint.Value)
                                    Else
                                        ' No HR data, assume 0
                                        sHR = 0
                                    End If

                                    ' Add track point
                                    frmMain.AddTrackPoint(TrackTime, sLatitude, sLongitude, sAltitude, sHR)
                                End If
                                ' Closing a ReadSubtree reader leaves the parent on the subtree's
                                ' end tag, so the lap reader continues after this track point.
                                xrTrackPoint.Close()
                            Loop

                            xrLap.Close()
                        Loop
                    End If

                    xrActivity.Close()
                End If
            Loop

            Success = True
        Catch
            Success = False
        Finally
            ' Each reader is closed in its own Try because any of them may still be Nothing or
            ' already closed.
            Try
                xrTrackPoint.Close()
            Catch
            End Try
            Try
                xrLap.Close()
            Catch
            End Try
            Try
                xrActivity.Close()
            Catch
            End Try
            Try
                xrMain.Close()
            Catch
            End Try
        End Try

        If Success = True Then
            Me.Hide()
        End If

        ' These run even when loading failed, so whatever was added before the error is still
        ' processed and drawn.
        frmMain.ProcessTrack()
        frmMain.DelayDrawPicture()
        frmMain.UpdatePlaybackControls()
        frmTrackView.ResetViewSettings()

        Application.UseWaitCursor = False

        If Success = False Then
            MsgBox("Error loading track")
        End If
    End Sub

End Class
