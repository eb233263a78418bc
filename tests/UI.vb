Imports System.Collections.ObjectModel
Imports System.Reflection

' One worker thread runs every test, so the forms and their message loop stay on one thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True, MaxParallelThreads:=1)>

''' <summary>
''' Reaches the program as it joins itself: the default form instances, the private members of
''' frmMain, and every modal box, which is answered so that none is left open.
''' </summary>
Module UI

    ''' <summary>The full path of a file in tests/data.</summary>
    Function Data(ByVal Name As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "data", Name)
    End Function

    ''' <summary>Answers each modal window; Cancel when Nothing. None: the answer clicked for itself.</summary>
    Public Answer As Func(Of Form, DialogResult)
    ''' <summary>The text of each modal window that was answered.</summary>
    Public Boxes As New List(Of String)
    Private WithEvents Watcher As Timer
    Private Seen As New HashSet(Of Form)

    ''' <summary>The main window, started once and then cleared as File > New clears it.</summary>
    Function Program() As frmMain
        Answer = Nothing
        Boxes.Clear()
        Dim f As frmMain = DefaultForm("frmMain")
        If Not f.Visible Then Return Restart()
        Invoke(f, "SetOGPSFile", "", True)
        Invoke(f, "NewOGPSFile", True)
        Pump()
        Return f
    End Function

    ''' <summary>Starts the main window anew with the given command line.</summary>
    Function Restart(ParamArray CommandLine() As String) As frmMain
        Dim MyProject As Type = GetType(frmMain).Assembly.GetType("OGPS.My.MyProject")
        Dim App As Object = MyProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        App.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(App, New ReadOnlyCollection(Of String)(CommandLine))
        ' The program reports its own version, not the test runner's.
        GetType(ApplicationServices.ApplicationBase).GetField("m_AssemblyInfo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(App, New ApplicationServices.AssemblyInfo(GetType(frmMain).Assembly))
        If Watcher Is Nothing Then
            Watcher = New Timer With {.Interval = 50}
            Watcher.Start()
        End If
        Dim Forms As Object = MyProject.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Forms.GetType().GetProperty("frmMain").SetValue(Forms, Nothing)
        Dim f As frmMain = DefaultForm("frmMain")
        f.Show()
        Pump()
        Return f
    End Function

    ''' <summary>An answer that picks the file in a file dialog and every track in frmSelectTracks.</summary>
    Function Choosing(ByVal Dialog As FileDialog, ByVal File As String) As Func(Of Form, DialogResult)
        Dialog.InitialDirectory = IO.Path.GetDirectoryName(File)
        Dim Ticks As Integer = 0
        Return Function(Box As Form)
                   If TypeOf Box Is frmSelectTracks Then Return SelectAllTracks(Box)
                   ' The dialog lists its folder in the background first: it is answered after that.
                   Ticks += 1
                   If Ticks < 6 Then Return DialogResult.None
                   Ticks = 0
                   CType(Member(Dialog, "fileNameComboBox"), ComboBox).Text = File
                   CType(Member(Dialog, "openSaveButton"), Button).PerformClick()
                   Return DialogResult.None
               End Function
    End Function

    ''' <summary>A folder of its own for the files a test writes.</summary>
    Function TempFolder() As String
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ogps-tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>The program's own settings (My.Settings).</summary>
    Function Settings() As Object
        Return GetType(frmMain).Assembly.GetType("OGPS.My.MySettings").GetProperty("Default").GetValue(Nothing)
    End Function

    Function DefaultForm(ByVal Name As String) As Form
        Dim Forms As Object = GetType(frmMain).Assembly.GetType("OGPS.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return Forms.GetType().GetProperty(Name).GetValue(Forms)
    End Function

    ''' <summary>Lets the form handle what is waiting, such as the delayed draws.</summary>
    Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    Function Invoke(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Return Target.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Target, Args)
    End Function

    ''' <summary>A private field or property of the target.</summary>
    Function Member(ByVal Target As Object, ByVal Name As String) As Object
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim Owner As Type = Target.GetType()
        Do While Owner.GetField(Name, Flags) Is Nothing And Owner.GetProperty(Name, Flags) Is Nothing
            Owner = Owner.BaseType
        Loop
        Dim Field As FieldInfo = Owner.GetField(Name, Flags)
        If Field IsNot Nothing Then Return Field.GetValue(Target)
        Return Owner.GetProperty(Name, Flags).GetValue(Target)
    End Function

    Sub SetMember(ByVal Target As Object, ByVal Name As String, ByVal Value As Object)
        Target.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).SetValue(Target, Value)
    End Sub

    Function Tracks(ByVal f As frmMain) As Track()
        Return Member(f, "Track")
    End Function

    ''' <summary>Picks every listed track in frmSelectTracks and presses OK.</summary>
    Function SelectAllTracks(ByVal f As Form) As DialogResult
        Dim List As ListBox = Member(f, "lstTracks")
        For i As Integer = 0 To List.Items.Count - 1
            List.SetSelected(i, True)
        Next
        CType(Member(f, "btnOK"), Button).PerformClick()
        Return DialogResult.None
    End Function

    Private Sub Watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watcher.Tick
        Dim Open As New List(Of Form)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal And f.Visible Then
                Open.Add(f)
                Dim Text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If Seen.Add(f) Then Boxes.Add(If(Text Is Nothing, f.Text, Text.GetValue(f)))
                Try
                    Dim Result As DialogResult = If(Answer Is Nothing, DialogResult.Cancel, Answer(f))
                    If Result <> DialogResult.None Then f.DialogResult = Result
                Catch ex As Exception
                    Boxes.Add(ex.Message)
                    f.DialogResult = DialogResult.Cancel
                End Try
            End If
        Next
        Seen.IntersectWith(Open)
    End Sub

End Module
