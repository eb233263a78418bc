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

    ''' <summary>The main window, started once with the given command line and then cleared.</summary>
    Function Program(ParamArray CommandLine() As String) As frmMain
        Dim f As frmMain = DefaultForm("frmMain")
        If Not f.Visible Then
            Dim App As Object = GetType(frmMain).Assembly.GetType("OGPS.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            App.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(App, New ReadOnlyCollection(Of String)(CommandLine))
            Watcher = New Timer With {.Interval = 50}
            Watcher.Start()
            f.Show()
        Else
            Answer = Nothing
            Boxes.Clear()
            Invoke(f, "SetOGPSFile", "", True)
            Invoke(f, "NewOGPSFile", True)
        End If
        Pump()
        Return f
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
        Dim Field As FieldInfo = Target.GetType().GetField(Name, Flags)
        If Field IsNot Nothing Then Return Field.GetValue(Target)
        Return Target.GetType().GetProperty(Name, Flags).GetValue(Target)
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
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal And f.Visible Then
                Dim Text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Boxes.Add(If(Text Is Nothing, f.Text, Text.GetValue(f)))
                Dim Result As DialogResult = If(Answer Is Nothing, DialogResult.Cancel, Answer(f))
                If Result <> DialogResult.None Then f.DialogResult = Result
            End If
        Next
    End Sub

End Module
