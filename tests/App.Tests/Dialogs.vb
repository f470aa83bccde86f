'' Answers the message boxes and file or folder dialogs that a job opens, as a user would, and keeps what the boxes said.
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly replies As Queue(Of String)
    Private ReadOnly timer As New Timer With {.Interval = 30}
    Private settling As Integer
    ' Done in the step that answers the next message box, before its answer: a click the user makes while the box is up.
    Public WhileUp As Action

    ' Each box or dialog takes the next reply: a message box's button ("OK", "Yes", "No", "Cancel"; "OK" once they run out),
    ' a file dialog's file name(s) ("a.xls" or "a.xls|b.xls"), a folder dialog's folder; "Cancel" cancels a dialog;
    ' a window of the program the names of its buttons to click ("cpubd,OK_Button").
    Public Sub New(ParamArray buttons() As String)
        replies = New Queue(Of String)(buttons)
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso f.Tag Is Nothing Then
                f.Tag = "answered"
                Messages.Add(CStr(Field(f, "msgbox_text")))
                Dim reply As String = If(replies.Count > 0, replies.Dequeue(), "OK")
                Dim click As Action = WhileUp
                WhileUp = Nothing
                If click IsNot Nothing Then click()
                For Each c As Control In f.Controls
                    If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = reply Then CType(c, Button).PerformClick()
                Next
                Exit For
            ElseIf f.GetType().Name = "DialogForm" AndAlso f.Visible Then
                ' A dialog is answered once it has settled.
                settling += 1
                If settling < 30 Then Exit For
                settling = 0
                Dim reply As String = replies.Dequeue()
                Dim owner As Object = Field(f, "owner")
                If reply = "Cancel" Then
                    f.DialogResult = DialogResult.Cancel
                ElseIf TypeOf owner Is FileDialog Then
                    ' As the dialog's own Open button ends it, with the file names taken.
                    GetType(FileDialog).GetField("fileNames", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(owner, reply.Split("|"c))
                    GetType(FileDialog).GetMethod("CleanupOnClose", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(owner, Nothing)
                    f.DialogResult = DialogResult.OK
                Else
                    CType(owner, FolderBrowserDialog).SelectedPath = reply
                    f.DialogResult = DialogResult.OK
                End If
                Exit For
            ElseIf f.Modal AndAlso f.Visible AndAlso f.Tag Is Nothing AndAlso f.GetType().Namespace = "ExcelMerge" Then
                ' A window of the program: the reply names the buttons to click, in order (after this tick, so that
                ' the boxes they open are answered too).
                f.Tag = "answering"
                Messages.Add(f.Text)
                Dim names() As String = replies.Dequeue().Split(","c)
                f.BeginInvoke(New Action(Sub()
                                             For Each name As String In names
                                                 Dim button As Object = f.Controls.Find(name, True)(0)
                                                 button.PerformClick()
                                             Next
                                             f.Tag = Nothing
                                         End Sub))
                Exit For
            End If
        Next
    End Sub

    Private Shared Function Field(o As Object, name As String) As Object
        Dim t As Type = o.GetType()
        Do While t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing
            t = t.BaseType
        Loop
        Return t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
