Imports System.Reflection

' Answers the message boxes that a job opens, as a user would, and keeps what they said.
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly replies As Queue(Of String)
    Private ReadOnly timer As New Timer With {.Interval = 30}

    ' Each box is answered with the next of the given buttons ("OK", "Yes", "No", "Cancel"); "OK" once they run out.
    Public Sub New(ParamArray buttons() As String)
        replies = New Queue(Of String)(buttons)
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso f.Tag Is Nothing Then
                f.Tag = "answered"
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim reply As String = If(replies.Count > 0, replies.Dequeue(), "OK")
                For Each c As Control In f.Controls
                    If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = reply Then CType(c, Button).PerformClick()
                Next
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
