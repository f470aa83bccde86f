' Stand-in for the helper programs that the merge tool starts with Shell and that are not among its
' files: autoshutdowncomputer.exe (shuts the computer down after a run) and vbarun.exe / vbanorun.exe
' (started before and after the macros are cleared). The build copies this one program under the
' three names. It only says which one was started; it never shuts the machine down.
Module Helper
    Sub Main()
        Console.WriteLine(IO.Path.GetFileName(Environment.GetCommandLineArgs()(0)) & ": stand-in, nothing done")
    End Sub
End Module
