' Keeps an ordered list of colors, writes it as text in the form "Name: (A, R, G, B), ..." and
' rebuilds it from groups in that form. It also keeps a combo box for the number of colors and an
' array of color buttons in step with the list. Load parses the text and then calls UpdateControls
' to show the result. Changing the count in the combo box rebuilds the list from the buttons'
' current colors. Clicking a button opens frmMain.ColorDialog1 and stores the chosen color at the
' index held in the button's Tag. Both handlers raise SettingChanged.
Option Explicit On

Imports System.Drawing.Color
Imports System.Drawing
Imports System.Windows.Forms

Public Class ColorList
   Implements DisplaySetting

   Public WithEvents cboNumberOfColors As ComboBox
   Public btnColor() As Button
   Public Event SettingChanged() Implements DisplaySetting.SettingChanged

   Dim varName As String
   Dim varColorList As List(Of Color)
   ''' <summary>
   ''' True while UpdateControls writes to the controls, so the handlers ignore the events this
   ''' causes and neither rewrite the list nor raise SettingChanged.
   ''' </summary>
   Dim UpdatingControls As Boolean

   Public Sub New(ByRef Name As String, ByRef ColorArray As Color())
      varName = Name
      varColorList = New List(Of Color)(ColorArray)
   End Sub
   Public Sub Load(ByRef Setting As String) Implements DisplaySetting.Load
      ' Removing ")" and splitting on "(" turns "(255, 0, 0, 255), (255, 0, 128, 0), " into "255,
      ' 0, 0, 255, " and "255, 0, 128, 0, ", and the trailing comma only adds an unused fifth
      ' field.
      Dim Trimmed As String = Setting.Replace(")", "")
      Dim ColorStrings As String() = Trimmed.Split(New String() {"("}, StringSplitOptions.RemoveEmptyEntries)
      Dim Parts As String()
      varColorList = New List(Of Color)
      For Each ColorString As String In ColorStrings
         Parts = ColorString.Split(","c)
         ' Fields are read in A, R, G, B order, matching Save, and a group with fewer than four
         ' fields throws IndexOutOfRangeException.
         varColorList.Add(System.Drawing.Color.FromArgb(ParseInteger(Trim(Parts(0))), ParseInteger(Trim(Parts(1))), ParseInteger(Trim(Parts(2))), ParseInteger(Trim(Parts(3)))))
      Next
      If varColorList.Count = 0 Then Throw New Exception("Color list must have at least one color")
      UpdateControls()
   End Sub
   Public Function Save() As String Implements DisplaySetting.Save
      Dim Setting As String = varName & ": "
      For Each Color As Color In varColorList
         ' Each color adds "(A, R, G, B), ", so the text ends with ", ", which the parsing in Load
         ' tolerates within a group.
         Setting &= "(" & EncodeInteger(Color.A) & ", " & EncodeInteger(Color.R) & ", " & EncodeInteger(Color.G) & ", " & EncodeInteger(Color.B) & "), "
      Next
      Return Setting
   End Function
   Public Sub UpdateControls()
      UpdatingControls = True
      If Not IsNothing(cboNumberOfColors) Then cboNumberOfColors.SelectedItem = EncodeInteger(Count)
      If Not IsNothing(btnColor) Then
         ' Buttons at or beyond Count are hidden, not removed, so they keep their last colors.
         For I = 0 To btnColor.GetUpperBound(0)
            If I < Count Then
               btnColor(I).BackColor = Me.Color(I)
               btnColor(I).Visible = True
            Else
               btnColor(I).Visible = False
            End If
         Next
      End If
      UpdatingControls = False
   End Sub

   Private Sub cboNumberOfColors_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNumberOfColors.SelectedIndexChanged
      Dim NewCount As Integer
      If UpdatingControls Then Exit Sub
      With cboNumberOfColors
         NewCount = ParseInteger(.SelectedItem)
      End With
      ' The list is rebuilt from the buttons' colors, so raising the count brings back the colors
      ' that hidden buttons kept, and btnColor must already be set when the combo box fires.
      varColorList = New List(Of Color)
      For I = 0 To btnColor.GetUpperBound(0)
         If I < NewCount Then
            varColorList.Add(btnColor(I).BackColor)
            btnColor(I).Visible = True
         Else
            btnColor(I).Visible = False
         End If
      Next

      RaiseEvent SettingChanged()

   End Sub


   Public Sub btnColor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      If UpdatingControls Then Exit Sub
      ' sender is late bound here, and the dialog opens on the button's current color, so the list
      ' changes only when OK is chosen.
      frmMain.ColorDialog1.Color = sender.BackColor
      If frmMain.ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
         sender.BackColor = frmMain.ColorDialog1.Color
         varColorList(CInt(sender.Tag)) = sender.BackColor
         RaiseEvent SettingChanged()
      End If

   End Sub
   Public ReadOnly Property IsFeature() As Boolean Implements DisplaySetting.IsFeature
      Get
         Return False
      End Get
   End Property
   ''' <summary>
   ''' As the default property, it lets an instance be indexed directly, as in List(I).
   ''' </summary>
   Default Public ReadOnly Property [Color](ByVal I As Integer) As Color
      Get
         Return varColorList(I)
      End Get
   End Property
   Public ReadOnly Property Count() As Integer
      Get
         Return varColorList.Count
      End Get
   End Property

End Class
