Imports System.Reflection

''' <summary>
''' Answers the message boxes that the code under test shows on this thread, in order, and keeps
''' their texts. Without it a message box would wait for a person.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Friend ReadOnly Texts As New List(Of String)
    Private ReadOnly replies As New Queue(Of DialogResult)
    Private WithEvents tmr As New Timer()

    Friend Sub New(ParamArray answers() As DialogResult)
        For Each a As DialogResult In answers
            replies.Enqueue(a)
        Next
        tmr.Interval = 100
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(replies.Count > 0, replies.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Dispose()
    End Sub
End Class

Friend Module UI
    ''' <summary>Calls a form's own event handler, as the event would.</summary>
    Friend Sub Raise(ByVal target As Object, ByVal handler As String, ByVal sender As Object, ByVal e As EventArgs)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {sender, e})
    End Sub
End Module
