''' <summary>
''' Shows a picture drawn off-screen in a PictureBox, with a zoom list, scroll bars and left-drag
''' panning. The owner answers DrawPicture by setting MapWidth and MapHeight, calling
''' SetScrollBars, drawing into ImageDestination and calling Render. The graph passes margins
''' around its plotting area and zooms and scrolls horizontally only.
''' </summary>
Public Class MapView

    ''' <summary>
    ''' Raised only from DrawPictureNow, which runs through BeginInvoke, so handlers run on the UI
    ''' thread after the current event has finished.
    ''' </summary>
    Public Event DrawPicture()

    ' Scroll offset and size of what scrolls, in zoomed pixels.
    Public PicX As Integer
    Public PicY As Integer
    Public MapWidth As Integer
    Public MapHeight As Integer
    ''' <summary>
    ''' Starts at 1 to match the "100%" item that the constructor selects. When that item parses to
    ''' 1, the zoom handler sees no change and queues no draw.
    ''' </summary>
    Public ZoomFactor As Single = 1

    Private WithEvents Picture As PictureBox
    Private WithEvents HScroll As HScrollBar
    Private WithEvents VScroll As VScrollBar
    Private WithEvents ZoomList As ToolStripComboBox
    Private HSpace As Integer
    Private VSpace As Integer
    Private HorizontalOnly As Boolean

    Private bmpPicture As Bitmap
    Private gPicture As Graphics
    ''' <summary>
    ''' Holds the snapshot taken by SaveState. CreatePicture disposes it and sets it to Nothing,
    ''' because its size would no longer match the new bitmap.
    ''' </summary>
    Private bmpState As Bitmap
    ''' <summary>
    ''' Cleared in DrawPictureNow before the event is raised, so a DelayDrawPicture call made from a
    ''' DrawPicture handler queues a fresh draw.
    ''' </summary>
    Private DrawPending As Boolean
    ''' <summary>
    ''' True only while SetScrollBars writes Bar.Value, so the ValueChanged handlers ignore changes
    ''' made by code and do not queue another draw.
    ''' </summary>
    Private SettingScrollBars As Boolean
    Private varDragging As Boolean
    Private DragStart As Point
    ''' <summary>
    ''' These offsets are recorded at the press. Each move is measured from DragStart against them,
    ''' so rounding does not build up over a drag.
    ''' </summary>
    Private DragPicX As Integer
    Private DragPicY As Integer

    Public Sub New(ByRef Picture As PictureBox, ByRef HScroll As HScrollBar, ByRef VScroll As VScrollBar, ByRef ZoomList As ToolStripComboBox)
        Me.New(Picture, HScroll, VScroll, ZoomList, 0, 0)
        ' The chained constructor sets HorizontalOnly to True, so it is reset here after the call
        ' returns.
        HorizontalOnly = False
    End Sub

    Public Sub New(ByRef Picture As PictureBox, ByRef HScroll As HScrollBar, ByRef VScroll As VScrollBar, ByRef ZoomList As ToolStripComboBox, ByRef HSpace As Integer, ByRef VSpace As Integer)
        Me.Picture = Picture
        Me.HScroll = HScroll
        Me.VScroll = VScroll
        Me.ZoomList = ZoomList
        Me.HSpace = HSpace
        Me.VSpace = VSpace
        HorizontalOnly = True
        ' The bitmap must exist before ImageDestination or Picture_Resize reads its size.
        CreatePicture()
        ZoomList.SelectedItem = "100%"
    End Sub

    ''' <summary>
    ''' Builds a new structure on each call from the offsets and zoom at that moment. Its Graphics
    ''' is disposed when a resize recreates the bitmap.
    ''' </summary>
    Public ReadOnly Property ImageDestination() As frmMain.ImageDestinationStructure
        Get
            Dim d As frmMain.ImageDestinationStructure
            d.Graphics = gPicture
            d.PicX = PicX
            d.PicY = PicY
            d.Width = bmpPicture.Width
            d.Height = bmpPicture.Height
            d.ZoomFactor = ZoomFactor
            Return d
        End Get
    End Property

    Public ReadOnly Property Dragging() As Boolean
        Get
            Return varDragging
        End Get
    End Property

    Public Sub Render()
        ' The PictureBox displays bmpPicture directly, because CreatePicture set it as
        ' Picture.Image.
        Picture.Refresh()
    End Sub

    ''' <summary>
    ''' Asks for one DrawPicture from the message loop, so several asks give one draw and none is
    ''' made while the form is still loading.
    ''' </summary>
    Public Sub DelayDrawPicture()
        If DrawPending Then Exit Sub
        DrawPending = True
        ' With no handle yet, DrawPending stays True and Picture_HandleCreated queues the draw
        ' later. Until then, further calls return at the first check.
        If Picture.IsHandleCreated Then Picture.BeginInvoke(New MethodInvoker(AddressOf DrawPictureNow))
    End Sub

    Public Sub Reset()
        PicX = 0
        PicY = 0
        ZoomFactor = 1
        ZoomList.SelectedItem = "100%"
        DelayDrawPicture()
    End Sub

    Public Sub AdjustZoom(ByRef Steps As Integer)
        ' Clamps to the list bounds. For example, with 3 items, index 2 and Steps +5, the index
        ' stays 2. A changed index raises ZoomList_SelectedIndexChanged, which applies the new
        ' factor.
        ZoomList.SelectedIndex = Math.Max(0, Math.Min(ZoomList.Items.Count - 1, ZoomList.SelectedIndex + Steps))
    End Sub

    Public Sub SetScrollBars()
        SettingScrollBars = True
        ' For example, MapWidth 1000, visible width 400 and PicX 700 give a clamped PicX of 600.
        PicX = SetScrollBar(HScroll, MapWidth, VisibleWidth, PicX)
        PicY = SetScrollBar(VScroll, MapHeight, VisibleHeight, PicY)
        SettingScrollBars = False
    End Sub

    Public Sub SaveState()
        ' The previous snapshot is disposed through ReplaceState.
        ReplaceState(bmpPicture.Clone())
    End Sub

    Public Sub RestoreState()
        If IsNothing(bmpState) Then Exit Sub
        Dim Mode As Drawing2D.CompositingMode = gPicture.CompositingMode
        ' SourceCopy replaces pixels, alpha included, instead of blending, so transparent areas of
        ' the snapshot clear what was drawn over them. The owner's mode is restored afterwards.
        gPicture.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        gPicture.DrawImageUnscaled(bmpState, 0, 0)
        gPicture.CompositingMode = Mode
    End Sub

    Private ReadOnly Property VisibleWidth() As Integer
        Get
            Return Picture.ClientSize.Width - 2 * HSpace
        End Get
    End Property

    Private ReadOnly Property VisibleHeight() As Integer
        Get
            Return Picture.ClientSize.Height - 2 * VSpace
        End Get
    End Property

    ''' <summary>
    ''' Returns the offset kept within range. Nothing scrolls when the length fits the view, and
    ''' the picture then sits at offset 0.
    ''' </summary>
    Private Function SetScrollBar(ByRef Bar As ScrollBar, ByRef Length As Integer, ByRef Visible As Integer, ByRef Position As Integer) As Integer
        ' Visible drops to zero or below when the margins are as large as the client area.
        If Length <= Visible Or Visible <= 0 Then
            Bar.Enabled = False
            Return 0
        End If
        Position = Math.Max(0, Math.Min(Position, Length - Visible))
        Bar.Minimum = 0
        ' A WinForms scroll bar can be moved by the user only up to Maximum - LargeChange + 1,
        ' which is Length - Visible. That matches the clamp above.
        Bar.Maximum = Length - 1
        Bar.LargeChange = Visible
        Bar.SmallChange = Math.Max(1, Visible \ 10)
        Bar.Value = Position
        Bar.Enabled = True
        Return Position
    End Function

    Private Sub CreatePicture()
        Dim bmpOld As Bitmap = bmpPicture
        If Not IsNothing(gPicture) Then gPicture.Dispose()
        ' A Bitmap cannot have a zero dimension, for example while the window is minimised, so the
        ' minimum is 1.
        bmpPicture = New Bitmap(Math.Max(1, Picture.ClientSize.Width), Math.Max(1, Picture.ClientSize.Height))
        gPicture = Graphics.FromImage(bmpPicture)
        Picture.Image = bmpPicture
        ' The old bitmap is disposed only after the PictureBox holds the new one.
        If Not IsNothing(bmpOld) Then bmpOld.Dispose()
        ReplaceState(Nothing)
    End Sub

    Private Sub ReplaceState(ByRef NewState As Bitmap)
        If Not IsNothing(bmpState) Then bmpState.Dispose()
        bmpState = NewState
    End Sub

    Private Sub DrawPictureNow()
        DrawPending = False
        RaiseEvent DrawPicture()
    End Sub

    Private Sub ZoomList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomList.SelectedIndexChanged
        Dim Item As String = ZoomList.SelectedItem.ToString
        ' The last character is dropped and the rest divided by 100, so "50%" gives 0.5.
        Dim NewZoomFactor As Single = ParseSingle(Item.Substring(0, Item.Length - 1)) / 100
        If NewZoomFactor = ZoomFactor Then Exit Sub

        ' The map point at the centre of the view stays there.
        PicX = CInt((PicX + VisibleWidth / 2) * NewZoomFactor / ZoomFactor - VisibleWidth / 2)
        ' For example, zooming from 1 to 2 with PicX 100 and a visible width of 400 gives (100 +
        ' 200) * 2 - 200 = 400. The offset is not clamped here; SetScrollBars clamps it during the
        ' owner's draw.
        If Not HorizontalOnly Then PicY = CInt((PicY + VisibleHeight / 2) * NewZoomFactor / ZoomFactor - VisibleHeight / 2)
        ZoomFactor = NewZoomFactor
        DelayDrawPicture()
    End Sub

    Private Sub HScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScroll.ValueChanged
        If SettingScrollBars Then Exit Sub
        ' The scroll value is in zoomed pixels, the same units as PicX.
        PicX = HScroll.Value
        DelayDrawPicture()
    End Sub

    Private Sub VScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScroll.ValueChanged
        If SettingScrollBars Then Exit Sub
        PicY = VScroll.Value
        DelayDrawPicture()
    End Sub

    Private Sub Picture_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Picture.MouseDown
        ' Ctrl and Shift drags are left to the owner (the graph's value range).
        If e.Button = MouseButtons.Left And (Control.ModifierKeys And (Keys.Control Or Keys.Shift)) = Keys.None Then
            varDragging = True
            DragStart = e.Location
            DragPicX = PicX
            DragPicY = PicY
        End If
    End Sub

    Private Sub Picture_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Picture.MouseMove
        If Not varDragging Then Exit Sub
        ' The offset moves against the mouse, so the picture follows the cursor. For example,
        ' DragPicX 100 and a 30-pixel drag to the right give 70.
        PicX = DragPicX - (e.X - DragStart.X)
        If Not HorizontalOnly Then PicY = DragPicY - (e.Y - DragStart.Y)
        DelayDrawPicture()
    End Sub

    Private Sub Picture_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Picture.MouseUp
        If e.Button = MouseButtons.Left Then varDragging = False
    End Sub

    Private Sub Picture_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Picture.HandleCreated
        ' Sends any draw that was requested before the handle existed.
        If DrawPending Then Picture.BeginInvoke(New MethodInvoker(AddressOf DrawPictureNow))
    End Sub

    Private Sub Picture_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Picture.Resize
        ' The bitmap is recreated only on a real size change. The new bitmap is blank and has no
        ' snapshot, so a redraw is queued.
        If Picture.ClientSize.Width = bmpPicture.Width And Picture.ClientSize.Height = bmpPicture.Height Then Exit Sub
        CreatePicture()
        DelayDrawPicture()
    End Sub

End Class
