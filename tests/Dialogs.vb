Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The forms share Mono's one display connection: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Answers the modal dialogs that a test's code opens, in the order given, and records what each said
' (a message box's text, else the dialog's title).
Public Class Dialogs
    Implements IDisposable
    Private ReadOnly timer As New Timer With {.Interval = 50}
    Private ReadOnly answers As Queue(Of Action(Of Form))
    Private ReadOnly handled As New HashSet(Of Form)
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ParamArray answers As Action(Of Form)())
        Me.answers = New Queue(Of Action(Of Form))(answers)
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    ' Closes a dialog with the given result, as a click on that button does.
    Public Shared Function Click(result As DialogResult) As Action(Of Form)
        Return Sub(dialog) dialog.DialogResult = result
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not handled.Contains(f))
        If dialog Is Nothing Then Return
        handled.Add(dialog)
        Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Seen.Add(If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog))))
        Dim act As Action(Of Form) = If(answers.Count = 0, Click(DialogResult.Cancel), answers.Dequeue())
        ' Answered from the message loop, not from within the tick, so that a dialog the answer opens is answered too.
        dialog.BeginInvoke(New MethodInvoker(Sub() act(dialog)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
