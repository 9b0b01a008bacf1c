' How a test starts Template, and why so.
' * A start is a new AppDomain (Mono has them): Declarations_common (uApp, uOp, uUser...),
'   Kernel_common and My.Forms are fresh in it, as in a new process, yet a test can reach them.
' * In it, Driver's UI thread runs Template's own Main, Application.Run(My.Forms.frmMain), through
'   ExecuteAssembly (so Template.exe is the entry assembly), with no command-line arguments; or it
'   only creates the form. Eval runs a test's code on that thread by Control.BeginInvoke, which also
'   goes through while a modal frmDialogue is up; a call that hangs ends in a TimeoutException.
'   Errors the message loop catches are kept for the report, instead of Mono's error window.
' * Each Machine is a fresh profile folder: Mono's GetFolderPath(ApplicationData) reads
'   $XDG_CONFIG_HOME at each call, so it is set (process-wide; tests run one at a time) before each
'   start. $HOME can't move: Mono reads it once per process.
' * Restart = Start again on the same Machine. The form is never closed: frmMain_FormClosing and
'   End_game end with End (Environment.Exit), which would end the test process, so Stop disposes
'   the forms (no FormClosing), ends the loop and unloads the domain. If the program does call End,
'   the run aborts with "Template ended the test process (End)" and the stack. The Exit job needs a
'   child process: mono Template.exe, closed by a WM_DELETE_WINDOW client message (no window manager
'   under Xvfb), which reaches frmMain_FormClosing.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public NotInheritable Class Machine
    Implements IDisposable
    Public ReadOnly Profile As String = Path.Combine(Path.GetTempPath(), "template-tests", Guid.NewGuid().ToString("N"))
    Public Program As Driver
    Private Domain As AppDomain

    Public Function Start(Optional show As Boolean = True, Optional timeoutMs As Integer = 60000) As Driver
        [Stop]()
        Directory.CreateDirectory(Profile)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Profile)
        Environment.SetEnvironmentVariable("TEMPLATE_BROWSER_LOG", Path.Combine(Profile, "browser.log"))
        Domain = AppDomain.CreateDomain("Template", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory})
        Program = CType(Domain.CreateInstanceAndUnwrap(GetType(Driver).Assembly.FullName, GetType(Driver).FullName), Driver)
        Program.Open(show, timeoutMs)
        Return Program
    End Function

    Public Sub [Stop]()
        If Domain Is Nothing Then Return
        Try : Program.Close() : Catch : End Try
        Try : AppDomain.Unload(Domain) : Catch : End Try
        Domain = Nothing : Program = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub
End Class

''' <summary>Lives in the program's domain; every call from a test crosses into it.</summary>
Public Class Driver
    Inherits MarshalByRefObject
    Private Ui As Thread, Marshaller As Control, Shown As Boolean
    Private ReadOnly Errors As New List(Of String)

    Public Sub Open(show As Boolean, timeoutMs As Integer)
        Dim ready As New ManualResetEvent(False), failure As Exception = Nothing
        Ui = New Thread(Sub()
                            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
                            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Console.Error.WriteLine("Template ended the test process (End): " & Environment.StackTrace)
                            Dim noArgs As New ObjectModel.ReadOnlyCollection(Of String)(New String() {})
                            GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Global.Template.My.MyProject.Application, noArgs, Nothing)
                            Marshaller = New Control() : Marshaller.CreateControl() : Dim h = Marshaller.Handle
                            Try
                                AddHandler Global.Template.My.MyProject.Forms.frmMain.Shown, Sub() Shown = True
                                ready.Set()
                                ' Template's Main: Application.Run(My.Forms.frmMain), with Template.exe as the entry assembly.
                                If show Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(Global.Template.frmMain).Assembly.Location)
                            Catch ex As Exception
                                If ready.WaitOne(0) Then Errors.Add(ex.ToString()) Else failure = ex
                            End Try
                            ready.Set()
                            Application.Run() ' after Main, or without it: Eval goes on working until Close
                            Marshaller.Dispose()
                        End Sub) With {.IsBackground = True}
        Ui.SetApartmentState(ApartmentState.STA) : Ui.Start() : ready.WaitOne()
        If failure IsNot Nothing Then Throw New InvalidOperationException(failure.ToString())
        Dim until = Now.AddMilliseconds(timeoutMs)
        While show AndAlso Not Eval(Function() Shown OrElse uDialogue.Active OrElse uApp.Startup_sequence >= StartupSequenceType.StartupSequenceComplete OrElse Errors.Count > 0)
            If Now > until Then Errors.Add("The start did not settle in " & timeoutMs & " ms.") : Exit While
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>Runs f on the program's UI thread. f crosses into the domain, so it may not capture
    ''' locals (their closure isn't serializable): pass a value as arg. The result must be serializable.</summary>
    Public Function Eval(f As Func(Of Object, Object), arg As Object, Optional timeoutMs As Integer = 60000) As Object
        Return Eval(Function() f(arg), timeoutMs)
    End Function

    Public Function Eval(f As Func(Of Object), Optional timeoutMs As Integer = 60000) As Object
        Dim result As Object = Nothing, failure As Exception = Nothing
        Dim done = Marshaller.BeginInvoke(New MethodInvoker(Sub()
                                                                Try : result = f() : Catch ex As Exception : failure = ex : End Try
                                                            End Sub))
        If Not done.AsyncWaitHandle.WaitOne(timeoutMs) Then Throw New TimeoutException("The program's UI thread did not answer in " & timeoutMs & " ms.")
        If failure IsNot Nothing Then Throw New InvalidOperationException(failure.ToString())
        Return result
    End Function

    Public Sub Run(a As Action)
        Eval(Function()
                 a()
                 Return Nothing
             End Function)
    End Sub

    ''' <summary>Where the start got to, as a line per value.</summary>
    Public Function Report() As String
        Return CStr(Eval(Function() String.Join(vbLf,
            "Startup_sequence: " & uApp.Startup_sequence & " (" & CInt(StartupSequenceType.StartupSequenceComplete) & " = complete); Form_loaded: " & uOp.Form_loaded & "; Shown: " & Shown,
            "uDialogue.Active: " & uDialogue.Active & "; Prompt: " & If(uDialogue.Prompt, "(none)"),
            "Status label: " & Global.Template.My.MyProject.Forms.frmMain.ToolStripStatusLabel1.Text,
            "uError: " & uError.Number & " " & uError.Description & " (in " & uError.Last_error_sub & ")",
            "Errors caught by the message loop: " & Errors.Count, String.Join(vbLf, Errors))))
    End Function

    Public Sub Close()
        Try
            Eval(Function()
                     For Each f In Application.OpenForms.Cast(Of Form)().ToList() : f.Dispose() : Next
                     Dim forms = Global.Template.My.MyProject.Forms ' the default instances, shown or not
                     For Each field In forms.GetType().GetFields() : TryCast(field.GetValue(forms), Form)?.Dispose() : Next
                     Return Nothing
                 End Function, 10000)
        Finally
            For i = 1 To 20
                If Not Ui.IsAlive Then Exit For
                Try : Marshaller.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread)) : Catch : End Try
                Ui.Join(500)
            Next
        End Try
    End Sub
End Class
