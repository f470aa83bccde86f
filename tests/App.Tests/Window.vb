' Opens the main window as the program does and calls its handlers as a user's clicks would.
Public Module Window
    ' The window after its Load and first Activated, with the scheme of curhbsz.ini on it.
    Public Function Open() As main
        Dim f As New main()
        f.Show()
        f.Activate()
        Application.DoEvents()
        ' Without a window manager (Xvfb) the window may not be activated: raise it as Windows does.
        If firstrun Then f.GetType().GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {EventArgs.Empty})
        Return f
    End Function

    ' Runs the form's handler of that name (a click, a mouse event...).
    Public Sub Handle(f As Form, handler As String, Optional e As EventArgs = Nothing)
        f.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(f, New Object() {f, If(e, EventArgs.Empty)})
    End Sub
End Module
