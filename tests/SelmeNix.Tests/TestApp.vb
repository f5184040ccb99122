Imports System.Collections
Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs all window work of the tests on one thread of its own, as the program does.
''' </summary>
Friend Module Ui

    Private ReadOnly work As New BlockingCollection(Of Action)()
    Private ReadOnly uiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim thread As New Thread(Sub()
                                     For Each item As Action In work.GetConsumingEnumerable()
                                         item()
                                     Next
                                 End Sub) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    Friend Sub Run(body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Lets the window work until the condition holds.
    ''' </summary>
    Friend Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("The window did not reach the state the test waits for.")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

End Module

''' <summary>
''' Answers dialogs as they open, in the order given, each by its caption: types the text into
''' it when one is given, then clicks the named button, or runs the given action on it.
''' </summary>
Friend NotInheritable Class DialogAnswers
    Implements IDisposable

    Private ReadOnly pending As New Queue(Of Tuple(Of String, Action(Of Form)))()
    Private WithEvents poll As New System.Windows.Forms.Timer With {.Interval = 50}

    Friend Sub New(ParamArray answers As String())
        For Each answer In answers
            Dim parts As String() = answer.Split("|"c)
            Add(parts(0), Sub(dialog)
                              If parts.Length > 2 Then TypeInto(dialog, parts(2))
                              Click(dialog, parts(1))
                          End Sub)
        Next
        poll.Start()
    End Sub

    Friend Function Add(caption As String, answer As Action(Of Form)) As DialogAnswers
        pending.Enqueue(Tuple.Create(caption, answer))
        Return Me
    End Function

    Friend Shared Sub Click(dialog As Form, buttonText As String)
        AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text = buttonText).PerformClick()
    End Sub

    Private Shared Sub TypeInto(dialog As Form, text As String)
        Dim box As Control = AllControls(dialog).FirstOrDefault(Function(c) TypeOf c Is TextBox)
        If box Is Nothing Then box = AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
        box.Text = text
    End Sub

    Friend Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Sub poll_Tick(sender As Object, e As EventArgs) Handles poll.Tick
        If pending.Count = 0 Then Return
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Text = pending.Peek().Item1)
        ' Answered from the message loop rather than inside this tick, so a dialog that the answer
        ' opens in turn is answered too.
        If dialog IsNot Nothing Then dialog.BeginInvoke(pending.Dequeue().Item2, dialog)
    End Sub

    ''' <summary>
    ''' Fails the test when a dialog it expected never opened.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        poll.Stop()
        If pending.Count > 0 Then Throw New Xunit.Sdk.XunitException($"The dialog '{pending.Peek().Item1}' never opened.")
    End Sub

End Class

''' <summary>
''' The program as one test starts it: a data folder of its own, the settings at their defaults
''' with the services pointed at the stand-ins, and Form1 shown on the UI thread.
''' </summary>
Friend NotInheritable Class TestApp
    Implements IDisposable

    Friend Const DeviceAddress As String = "127.0.0.1"
    Friend Const DevicePort As String = "2222"
    Friend Const DeviceUser As String = "netadmin"
    Friend Const DevicePassword As String = "netpass"
    Friend Const UpdateFeedUrl As String = "http://127.0.0.1:8771/update.xml"
    Friend Const AiBaseUrl As String = "http://127.0.0.1:8772/v1beta/"
    Friend Const AiKey As String = "test-key"

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "selmenix-test-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly DataRoot As String = Path.Combine(Folder, "MassUpdaterSSH")
    Friend ReadOnly ShellLog As String = Path.Combine(Folder, "shell.log")
    Friend Form As Form1

    ''' <summary>
    ''' Files that prepare writes under DataRoot are there before the program starts.
    ''' </summary>
    Friend Sub New(Optional prepare As Action(Of TestApp) = Nothing)
        Directory.CreateDirectory(DataRoot)
        ' Mono takes the application-data folder from XDG_CONFIG_HOME.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder)
        Environment.SetEnvironmentVariable("SHELL_STANDIN_LOG", ShellLog)
        Ui.Run(Sub()
                   Settings.Reset()
               End Sub)
        prepare?.Invoke(Me)
        Start()
    End Sub

    Friend Shared ReadOnly Property Settings As SelmeNix.My.MySettings
        Get
            Return SelmeNix.My.MySettings.Default
        End Get
    End Property

    Friend Sub WriteFile(relativePath As String, content As String)
        Dim fullPath As String = Path.Combine(DataRoot, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
        File.WriteAllText(fullPath, content)
    End Sub

    Friend Shared Function Texts(items As IEnumerable) As String()
        Return items.Cast(Of Object)().Select(Function(item) item.ToString()).ToArray()
    End Function

    Friend Function ReadFile(relativePath As String) As String
        Return File.ReadAllText(Path.Combine(DataRoot, relativePath))
    End Function

    Friend ReadOnly Property Log As String
        Get
            Return Form.logTextBox.Text
        End Get
    End Property

    ''' <summary>
    ''' Waits until the shell stand-ins of stubs/ have recorded the call.
    ''' </summary>
    Friend Sub ExpectShellCall(expected As String)
        Ui.WaitFor(Function() File.Exists(ShellLog) AndAlso File.ReadAllText(ShellLog).Contains(expected), 10)
    End Sub

    ''' <summary>
    ''' Types a credential and adds it, as a user does.
    ''' </summary>
    Friend Sub AddCredential(username As String, password As String)
        Form.usernameTextBox.Text = username
        Form.passwordTextBox.Text = password
        Form.addCredentialButton.PerformClick()
    End Sub

    ''' <summary>
    ''' Clicks Run and waits until the run has ended.
    ''' </summary>
    Friend Sub RunAndWait()
        Form.runButton.PerformClick()
        Ui.WaitFor(Function() Form.runButton.Enabled AndAlso Log.Contains("--- SSH Process"))
    End Sub

    Private Sub Start()
        Ui.Run(Sub()
                   ' The services are the stand-ins; nothing listens on port 9, so the check at start
                   ' fails at once.
                   Settings("UpdateXmlUrl") = "http://127.0.0.1:9/update.xml"
                   Settings("GeminiApiBaseUrl") = AiBaseUrl
                   Form = New Form1()
                   Form.Show()
                   Ui.WaitFor(Function() Log.Contains("[Updater] Application is up-to-date or update check failed"))
               End Sub)
    End Sub

    ''' <summary>
    ''' Closes the window, which stores the settings, and starts the program again from them.
    ''' </summary>
    Friend Sub Restart()
        Ui.Run(Sub()
                   Form.Close()
                   Form.Dispose()
                   Settings.Reload()
               End Sub)
        Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ui.Run(Sub()
                   For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
                       openForm.Close()
                   Next
                   Form.Dispose()
               End Sub)
        Directory.Delete(Folder, True)
    End Sub

End Class
