Imports System.Reflection

''' <summary>
''' Answers the message boxes (with a DialogResult) and input boxes (with a String) that the code
''' under test shows on this thread, in order, and keeps their texts. Without it they would wait
''' for a person.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Friend ReadOnly Texts As New List(Of String)
    Private ReadOnly replies As New Queue(Of Object)
    Private WithEvents tmr As New Timer()

    Friend Sub New(ParamArray answers() As Object)
        For Each a As Object In answers
            replies.Enqueue(a)
        Next
        tmr.Interval = 100
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(replies.Count > 0, CType(replies.Dequeue(), DialogResult), DialogResult.OK)
            ElseIf f.GetType() Is GetType(Form) AndAlso f.Modal AndAlso replies.Count > 0 Then
                Texts.Add(f.Controls.OfType(Of Label).First().Text)
                f.Controls.OfType(Of TextBox).First().Text = CStr(replies.Dequeue())
                f.AcceptButton.PerformClick()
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

    ''' <summary>A form's private control or field.</summary>
    Friend Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = target.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If p IsNot Nothing Then Return p.GetValue(target)
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function
End Module
