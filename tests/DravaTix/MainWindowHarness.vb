Imports System.Reflection
Imports GlobalDefinitions

''' <summary>
''' Runs the main window as the program runs it, with its settings and new projects in a folder of
''' its own, and answers the dialogs it opens as a user would, each answer once.
''' </summary>
Friend Class MainWindowHarness
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly ProjectsFolder As String
    ' What the main window's start-up sets for the whole process, put back afterwards.
    Private ReadOnly SavedPaths() As String = {GlobalSettings.SettingsPath, GlobalSettings.EngineSettingsPath, GlobalSettings.MainWindowSettingsPath, GlobalSettings.NewProjectsPath}
    Private ReadOnly SavedEngine As GlobalSettings.EngineSettings = GlobalSettings.Engine
    Private ReadOnly SavedMainWindow As MainWindowSettings = GlobalSettings.MainWindow
    Private ReadOnly SavedCaptions() As String = {BriteRel.Settings.InsertCaption, BriteRel.Settings.InsertPluralCaption}
    Private ReadOnly SavedShowInOut As Boolean = BriteRel.Settings.ShowInOutSettings
    Private ReadOnly Answers As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private WithEvents Driver As New Timer With {.Interval = 50}

    Public Sub New()
        Dim wRelative As String = "{LocalApplicationData}\DravaTixTests-" & Guid.NewGuid().ToString("N")
        Folder = Util.GetAbsolutePath(wRelative, True).Replace("\", IO.Path.DirectorySeparatorChar)
        GlobalSettings.SettingsPath = Folder & "\Settings"
        GlobalSettings.EngineSettingsPath = wRelative & "\Settings\Engine.xml"
        GlobalSettings.MainWindowSettingsPath = wRelative & "\Settings\MainWindow.xml"
        GlobalSettings.NewProjectsPath = wRelative & "\Projects"
        ProjectsFolder = IO.Path.Combine(Folder, "Projects")
        GlobalSettings.Engine = New GlobalSettings.EngineSettings
        GlobalSettings.MainWindow = New MainWindowSettings With {.FirstRun = False, .ShowNewPageAtStartUp = False}
        GlobalSettings.MRUList = New MRUList
        GlobalSettings.SaveSettings()
        Driver.Start()
    End Sub

    ''' <summary>
    ''' Starts the program's main window and waits until its start-up (settings, engine, start
    ''' page or command line) is over.
    ''' </summary>
    Public Function StartMainWindow() As DravaTix.frmMain
        GlobalSettings.MRUList = New MRUList
        ' Device IDs count on from every earlier engine start in this process; the routing
        ' expects them from 1, as at a program's start.
        ProjectTests.ResetDeviceIDs()
        Dim wForm As New DravaTix.frmMain
        wForm.Show()
        WaitFor("start-up", Function() Not CBool(GetField(wForm, "AppIsLoading")))
        Pump(300)
        Return wForm
    End Function

    ''' <summary>The next form of type T that opens gets Answer.</summary>
    Public Sub OnForm(Of T As Form)(ByVal Answer As Action(Of T))
        Answers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) Answer(DirectCast(f, T))))
    End Sub

    ''' <summary>The next form that Match accepts gets Answer (a form with no class of its own, as the VB input box).</summary>
    Public Sub OnForm(ByVal Match As Func(Of Form, Boolean), ByVal Answer As Action(Of Form))
        Answers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Match, Answer))
    End Sub

    ''' <summary>The next message box that opens is answered with the button named Caption.</summary>
    Public Sub OnMessageBox(ByVal Caption As String)
        Answers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType().Name = "MessageBoxForm",
            Sub(f) f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = Caption).PerformClick()))
    End Sub

    ''' <summary>The next file dialog gets the file name typed in, then Open (a save dialog's is Save).</summary>
    Public Sub OnFileDialog(ByVal FileName As String, Optional ByVal Button As String = "Open")
        Answers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType().Name = "DialogForm",
            Sub(f)
                f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                f.Controls.OfType(Of Button)().First(Function(b) b.Text = Button).PerformClick()
            End Sub))
    End Sub

    Public ReadOnly Property Unanswered() As Integer
        Get
            Return Answers.Count
        End Get
    End Property

    Private Sub Driver_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Driver.Tick
        For Each wForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not wForm.Visible Then Continue For
            For Each wAnswer In Answers
                If wAnswer.Key.Invoke(wForm) Then
                    ' Posted, so that a dialog the answer opens gets its own answer meanwhile.
                    Answers.Remove(wAnswer)
                    Dim wTarget As Form = wForm
                    wForm.BeginInvoke(New MethodInvoker(Sub() wAnswer.Value.Invoke(wTarget)))
                    Exit Sub
                End If
            Next
        Next
    End Sub

    Public Shared Sub Pump(ByVal Milliseconds As Integer)
        Dim wLimit As Date = Date.Now.AddMilliseconds(Milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < wLimit
    End Sub

    Public Shared Sub WaitFor(ByVal What As String, ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30)
        Dim wLimit As Date = Date.Now.AddSeconds(Seconds)
        Do Until Condition()
            If Date.Now > wLimit Then Throw New TimeoutException(What)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Calls one of the form's own handlers, as its control or menu would.</summary>
    Public Shared Function Run(ByVal Target As Object, ByVal Handler As String, ParamArray Args() As Object) As Object
        Dim wResult As Object = Target.GetType().GetMethod(Handler, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Target, Args)
        Pump(200)
        Return wResult
    End Function

    ''' <summary>A field of the form (a WithEvents field is a property).</summary>
    Public Shared Function GetField(ByVal Target As Object, ByVal Name As String) As Object
        Dim wFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim wField As FieldInfo = Target.GetType().GetField(Name, wFlags)
        If wField IsNot Nothing Then Return wField.GetValue(Target)
        Return Target.GetType().GetProperty(Name, wFlags).GetValue(Target)
    End Function

    Public Shared Function Control(Of T As Control)(ByVal Owner As Control, ByVal Name As String) As T
        Return DirectCast(Owner.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>Writes a 16-bit stereo WAV file of a sine tone.</summary>
    Public Shared Sub MakeWav(ByVal Path As String, ByVal Seconds As Double)
        Dim wRate As Integer = 44100
        EngineTests.MakeWave(Path, CInt(wRate * Seconds), 2, Function(c, i) CShort(8000 * Math.Sin(2 * Math.PI * 440 * i / wRate)))
    End Sub

    ''' <summary>
    ''' A main window still open is closed without saving, so that the audio engine is freed for
    ''' the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each wMain In Application.OpenForms.OfType(Of DravaTix.frmMain)().ToList()
            OnMessageBox("No")
            wMain.Close()
            Pump(300)
        Next
        Driver.Stop()
        For Each wForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            wForm.Dispose()
        Next
        GlobalSettings.SettingsPath = SavedPaths(0)
        GlobalSettings.EngineSettingsPath = SavedPaths(1)
        GlobalSettings.MainWindowSettingsPath = SavedPaths(2)
        GlobalSettings.NewProjectsPath = SavedPaths(3)
        GlobalSettings.Engine = SavedEngine
        GlobalSettings.MainWindow = SavedMainWindow
        BriteRel.Settings.InsertCaption = SavedCaptions(0)
        BriteRel.Settings.InsertPluralCaption = SavedCaptions(1)
        BriteRel.Settings.ShowInOutSettings = SavedShowInOut
        Try
            IO.Directory.Delete(Folder, True)
        Catch ex As IO.IOException
        End Try
    End Sub

End Class
