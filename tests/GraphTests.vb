''' <summary>
''' Exercises the activity graph. ProgramWithGraph loads the TCX activities, with SelectAllTracks as
''' the answer, ticks the graph box and selects the Track tab; the first two tests start from that
''' window. The step-finder test uses a bare window, and the DataRange test builds ranges directly
''' with no window at all.
''' </summary>
Public Class GraphTests

    ''' <summary>The main window with the two TCX activities loaded and the graph shown on the Track tab.</summary>
    Private Function ProgramWithGraph() As frmMain
        Dim f As frmMain = Program()
        Answer = AddressOf SelectAllTracks
        Invoke(f, "OpenUnknownFile", Data("activities.tcx"))
        CType(Member(f, "chkShowGraph"), CheckBox).Checked = True
        CType(Member(f, "TabControl1"), TabControl).SelectedTab = Member(f, "tabTrack")
        Pump()
        Pump()
        Return f
    End Function

    <Fact>
    Public Sub GraphIsDrawnInPlottingAreaAndZoomsHorizontally()
        Dim f As frmMain = ProgramWithGraph()
        Dim Graph As PictureBox = Member(f, "picGraph")
        Dim Area As RectangleF = Member(f, "PlottingArea")
        ' The margins are 48 pixels left and right and 24 top and bottom, so a 400 by 200 picture
        ' gives a 304 by 152 area at (48, 24).
        Assert.Equal(New RectangleF(48, 24, Graph.Width - 96, Graph.Height - 48), Area)

        Dim Shown As Bitmap = Graph.Image
        ' The sample is taken mid-width, two pixels above the area's bottom, and must be neither
        ' the graph background nor white.
        Dim Fill As Color = Shown.GetPixel(CInt(Area.Left + Area.Width / 2), CInt(Area.Bottom - 2))
        Assert.NotEqual(f.Display.GraphBackground.Color.ToArgb, Fill.ToArgb)
        Assert.NotEqual(Color.White.ToArgb, Fill.ToArgb)

        Dim View As MapView = Member(f, "GraphView")
        View.AdjustZoom(1)
        Pump()
        ' One step takes the zoom from 1 to 1.5, so a 304-pixel area becomes 456 wide. PicY stays
        ' 0 because the graph zooms only horizontally, and the wider graph enables the scrollbar.
        Assert.Equal(CInt(Area.Width * 1.5), View.MapWidth)
        Assert.Equal(0, View.PicY)
        Assert.True(CType(Member(f, "HScrollBar2"), HScrollBar).Enabled)

        ' The wheel zooms the view under the mouse pointer.
        Cursor.Position = Graph.PointToScreen(New Point(Graph.Width \ 2, Graph.Height \ 2))
        ' A delta of 120 is one notch. With the pointer over the graph, it moves the graph from
        ' 1.5 to 2 and leaves the map at 1.
        f.Form_MouseWheel(f, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
        Assert.Equal(2.0F, View.ZoomFactor)
        Assert.Equal(1.0F, CType(Member(f, "MapView"), MapView).ZoomFactor)
    End Sub

    <Fact>
    Public Sub RightDragOnGraphSelectsPoints()
        Dim f As frmMain = ProgramWithGraph()
        Dim Graph As PictureBox = Member(f, "picGraph")
        Dim Area As RectangleF = Member(f, "PlottingArea")
        Dim Y As Integer = CInt(Area.Top + Area.Height / 2)
        Invoke(f, "picGraph_MouseDown", Graph, New MouseEventArgs(MouseButtons.Right, 1, CInt(Area.Left + Area.Width / 3), Y, 0))
        Invoke(f, "picGraph_MouseMove", Graph, New MouseEventArgs(MouseButtons.Right, 0, CInt(Area.Left + Area.Width * 2 / 3), Y, 0))

        ' The activity has 12 points over 10 minutes, two at 5 minutes: a third and two thirds of the way.
        Assert.Equal(3, Member(f, "PointDown"))
        Assert.Equal(8, Member(f, "PointUp"))
        Assert.StartsWith("==== Track Segment ====", CType(Member(f, "txtTrackInformation"), TextBox).Text)
    End Sub

    <Fact>
    Public Sub NiceStepsRoundUpToWholeSteps()
        Dim f As frmMain = Program()
        ' Plain steps go 0.4 to 1, 3.7 to 5 and 23 to 25. Time steps are in seconds: 25 s to 30 s,
        ' 400 s to 10 minutes, 2.5 hours to 3 hours and 3 days to 5 days.
        Assert.Equal(1.0, Invoke(f, "FindNiceStep", 0.4))
        Assert.Equal(5.0, Invoke(f, "FindNiceStep", 3.7))
        Assert.Equal(25.0, Invoke(f, "FindNiceStep", 23.0))
        Assert.Equal(30.0, Invoke(f, "FindNiceTimeStep", 25.0))
        Assert.Equal(600.0, Invoke(f, "FindNiceTimeStep", 400.0))
        Assert.Equal(3 * 3600.0, Invoke(f, "FindNiceTimeStep", 2.5 * 3600))
        Assert.Equal(5 * 86400.0, Invoke(f, "FindNiceTimeStep", 3 * 86400.0))
    End Sub

    <Fact>
    Public Sub DataRangePadsByHalfAndFloorsNonnegative()
        Dim Elevation As New DataRange(frmMain.MeasurementEnum.Elevation)
        Elevation.SetValueRange(New frmMain.MeasurementRangeStructure With {.ValueLow = -10, .ValueHigh = 10}, True)
        ' Half the span pads each end: -10 to 10 spans 20, so 10 goes on each side.
        Assert.Equal(-20.0, Elevation.GraphLow)
        Assert.Equal(20.0, Elevation.GraphHigh)

        Dim Speed As New DataRange(frmMain.MeasurementEnum.Speed)
        Speed.SetValueRange(New frmMain.MeasurementRangeStructure With {.ValueLow = 2, .ValueHigh = 30}, True)
        ' 2 to 30 spans 28 and pads by 14 to -12 and 44; the speed low end floors at 0.
        Assert.Equal(0.0, Speed.GraphLow)
        Assert.Equal(44.0, Speed.GraphHigh)

        ' A range the user moved stays when new values come, unless a reset is asked for.
        Speed.GraphHigh = 50
        Speed.SetValueRange(New frmMain.MeasurementRangeStructure With {.ValueLow = 4, .ValueHigh = 8}, False)
        Assert.Equal(50.0, Speed.GraphHigh)
        Speed.SetValueRange(New frmMain.MeasurementRangeStructure With {.ValueLow = 4, .ValueHigh = 8}, True)
        ' With reset True, 4 to 8 pads by 2 and the high becomes 10.
        Assert.Equal(10.0, Speed.GraphHigh)
    End Sub

End Class
