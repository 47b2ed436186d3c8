Imports System.Reflection

' The window tests share one display and the programs' settings: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives a program's forms on the test's thread: pumps its messages and, from a WinForms Timer that
''' also fires inside modal loops, hands every modal form (a dialog, or Mono's MessageBox form) to
''' the test's answer, once.
''' </summary>
Public Class Ui
    Implements IDisposable

    ' The text of each message box, in the order they were shown.
    Public Shown As New List(Of String)
    Private ReadOnly answer As Action(Of Form)
    Private ReadOnly answered As New List(Of Form)
    Private WithEvents Timer As New Timer With {.Interval = 100}

    Public Sub New(ByVal answer As Action(Of Form))
        Me.answer = answer
        ' As under a debugger: a program that touches its controls from another thread fails.
        Control.CheckForIllegalCrossThreadCalls = True
        Timer.Start()
    End Sub

    Private Sub Answer_Modal(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        For Each form In Application.OpenForms.Cast(Of Form)().ToArray()
            If form.Modal AndAlso form.Visible AndAlso Not answered.Contains(form) Then
                answered.Add(form)
                Dim text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If text IsNot Nothing Then Shown.Add(text.GetValue(form))
                answer(form)
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds; fails after 30 seconds.</summary>
    Public Sub PumpUntil(ByVal condition As Func(Of Boolean))
        Dim deadline = DateTime.Now.AddSeconds(30)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("the program did not get there; message boxes: " & String.Join(" | ", Shown))
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    <Runtime.InteropServices.DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    ''' <summary>
    ''' Starts a program's command line in this process, as its user would type it: Mono's
    ''' Environment.GetCommandLineArgs, and so Application.StartupPath (the program's folder, here the
    ''' tests' folder) and My.Application.CommandLineArgs, then read it.
    ''' </summary>
    Public Shared Sub CommandLine(ByVal program As Assembly, ByVal ParamArray args As String())
        Dim argv = {IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, IO.Path.GetFileName(program.Location))}.Concat(args).ToArray()
        mono_runtime_set_main_args(argv.Length, argv)
        Dim myProject = program.GetTypes().First(Function(type) type.FullName.EndsWith(".My.MyProject"))
        Dim application = myProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        GetType(ApplicationServices.ConsoleApplicationBase).GetField("arguments", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(application, Nothing)
    End Sub

    ''' <summary>Answers a message box, or clicks the named button of a dialog.</summary>
    Public Shared Sub Click(ByVal form As Form, ByVal button As String)
        If form.GetType().Name = "MessageBoxForm" Then
            form.DialogResult = [Enum].Parse(GetType(DialogResult), button)
        Else
            CType(form.Controls.Find(button, True)(0), Button).PerformClick()
        End If
    End Sub

    ''' <summary>The program's log.</summary>
    Public Shared Function Log(ByVal form As Form) As String
        Return form.Controls("debugtext").Text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub

End Class
