Namespace ExcelMerge
Module Module1
    Public stophbbz As Boolean
    Public zcjcbool As Boolean
    Public pubthread As Threading.Thread
    Public zdhbtextstr As String
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Int32
    Public firstrun As Boolean
    Public Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        Dim strTemp As String
        ' LSet pads the buffer to 256 spaces so the API has room to write into. The API ends its
        ' result with a null character, so the text before the first Chr(0) is taken as the value,
        ' or as lpDefault when the key is absent.
        strTemp = LSet(strTemp, 256)
        GetPrivateProfileString(Section, AppName, lpDefault, strTemp, Len(strTemp), FileName)
        GetINI = Left(strTemp, InStr(strTemp, Chr(0)) - 1)
    End Function

    Public Function WriteINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As Long
        WriteINI = WritePrivateProfileString(Section, AppName, lpDefault, FileName)
    End Function

    Public Function GetFileExt(ByVal sFileName As String) As String
        Dim i As Integer
        ' Walks backward and stops at the first "." or space. A space stops the search as well, so
        ' "my file" yields "" rather than treating a dot before the space as an extension.
        For i = Len(sFileName) To 1 Step -1
            If InStr(". ", Mid(sFileName, i, 1)) Then Exit For
        Next
        ' i is 0 when neither character occurs. For "a.b.xls" the scan stops at the last dot and
        ' returns "xls". With no dot at all, the result is "".
        If i > 0 AndAlso Mid(sFileName, i, 1) = "." Then GetFileExt = Right(sFileName, Len(sFileName) - i) Else GetFileExt = ""
    End Function

    Public Sub killexcel()
        Dim p() As System.Diagnostics.Process
        Dim i As Integer
        ' Matches processes by the name excel regardless of who started them, so every running
        ' Excel instance is ended, including any the user opened separately.
        If System.Diagnostics.Process.GetProcessesByName("excel").Length > 0 Then
            p = System.Diagnostics.Process.GetProcessesByName("excel")
            For i = 0 To p.Length - 1
                p(i).Kill()
            Next
        End If
        p = Nothing
    End Sub

    Public Sub killinit()
        Dim p() As System.Diagnostics.Process
        Dim i As Integer
        If System.Diagnostics.Process.GetProcessesByName("ExcelMergeinit").Length > 0 Then
            p = System.Diagnostics.Process.GetProcessesByName("ExcelMergeinit")
            For i = 0 To p.Length - 1
                p(i).Kill()
            Next
        End If
        p = Nothing
    End Sub


    Function jm(ByVal jmstring As String) As String
        Dim xstr As String
        Dim jmstr As String = ""
        Dim keystr As String = "5693156614762843262656655648796219862538456931566147628432626566556487962198625384569315661476284326265665564879621986253845693156614762843262656655648796219862538456931566147628432626566556487962198625384"
        Dim keyint(0 To 200) As Integer
        Dim i As Integer
        ' Only indexes 1 to 200 are filled from the digit string. keyint(0) keeps its default of
        ' 0.
        For i = 1 To 200
            keyint(i) = Val(Mid(keystr, i, 1))
        Next i
        Dim j As Object
        Dim strlen As Object
        strlen = Len(jmstring)
        ' Each character becomes a decimal number appended to the output, so the result is all
        ' digits and its length varies with the values. The divisor is the last character's code,
        ' or the first character's code for the last position.
        For j = 1 To strlen
            If j <> strlen Then
                xstr = (Asc(Mid(jmstring, j, 1)) Mod Asc(Mid(jmstring, strlen, 1)))
            Else
                xstr = (Asc(Mid(jmstring, j, 1)) Mod Asc(Mid(jmstring, 1, 1)))
            End If
            If (Asc(Mid(jmstring, j, 1)) = Asc(Mid(jmstring, strlen, 1))) Then
                ' When the character equals the last character, the modulus comes from the key
                ' digit at 200 - j instead. Asc on an Integer reads its text, so a digit d gives
                ' code 48+d.
                xstr = (Asc(Mid(jmstring, j, 1)) Mod Asc(keyint(200 - j)))
            End If
            ' A final reduction by the code of key digit j. For example, 65 Mod 53 (digit 5) gives
            ' 12, which is appended as "12".
            xstr = (CDbl(xstr) Mod Asc(keyint(j)))
            jmstr = jmstr & LTrim(RTrim(xstr))
        Next j
        jm = jmstr
    End Function

    Public Function constr(ByVal Source As String) As String
        Dim sx As String
        Dim sy As String
        Dim i As Integer, j As Integer
        sx = Source
        Dim kk As Integer
        Dim s As String
        sy = "@"
        ' Expands a list such as "1-3,5" into "@1@2@3@5@". Comma-separated items are consumed one
        ' at a time, and each dash range is expanded inclusively. An empty input gives "@@".
        kk = InStr(1, sx, ",", 1)
        While kk > 0
            s = Left(sx, kk - 1)
            i = InStr(1, s, "-", 1)
            If i > 0 Then
                Dim y As Integer, yy As Integer
                y = Left(s, i - 1)
                yy = Right(s, Len(s) - i)
                For j = y To yy
                    sy = sy & Trim(Str(j)) & "@"
                Next j
            Else
                sy = sy & s & "@"
            End If
            sx = Right(sx, Len(sx) - kk)
            kk = InStr(1, sx, ",", 1)
        End While
        ' The text after the last comma has no trailing comma, so it is handled here with the same
        ' range-or-single logic as the loop body.
        i = InStr(1, sx, "-", 1)
        If i > 0 Then
            Dim y As Integer, yy As Integer
            y = Left(sx, i - 1)
            yy = Right(sx, Len(sx) - i)
            For j = y To yy
                sy = sy & Trim(Str(j)) & "@"
            Next j
        Else
            sy = sy & sx & "@"
        End If
        constr = sy
    End Function


    Public Function jmzcm(ByVal jmstring As String) As String
        Dim xstr As String
        Dim jmstr As String = ""
        Dim keystr As String = "128487786325487101554786639645124520511284877863254871015547866396451245205112848778632548710155478663964512452051128487786325487101554786639645124520511284877863254871015547866396451245205112848778632548710155478663964512452051"
        Dim keyint(0 To 200) As Integer
        Dim i As Integer
        For i = 1 To 200
            keyint(i) = Val(Mid(keystr, i, 1))
        Next i
        Dim j As Integer
        Dim strlen As Object
        Dim k As Integer
        strlen = Len(jmstring)
        For j = 1 To strlen
            ' At position 200, k becomes 0 and keyint(0) is 0, so that character is left
            ' unchanged. Otherwise each character code is raised by its key digit.
            k = j Mod 200
            xstr = CStr(Asc(Mid(jmstring, j, 1)) + keyint(k))
            jmstr = jmstr & Chr(xstr)
        Next j
        jmzcm = jmstr
    End Function

    Public Sub writearray(ByVal name As String, ByVal lfs As String)
        Dim FSo As Object
        Dim Sfl As Object
        Dim DropDate As String = name
        Dim readstr As String = lfs
        ' CreateTextFile with True overwrites any existing file, and WriteLine adds a line ending
        ' after lfs.
        FSo = CreateObject("Scripting.FileSystemObject")
        Sfl = FSo.CreateTextFile(DropDate, True)
        Sfl.WriteLine(readstr)
        Sfl.Close()
    End Sub

    Public Function mizcm(ByVal jmstring As String) As String
        Dim xstr As String
        Dim jmstr As String = ""
        Dim keystr As String = "128487786325487101554786639645124520511284877863254871015547866396451245205112848778632548710155478663964512452051128487786325487101554786639645124520511284877863254871015547866396451245205112848778632548710155478663964512452051"
        Dim keyint(0 To 200) As Integer
        Dim i As Integer
        For i = 1 To 200
            keyint(i) = Val(Mid(keystr, i, 1))
        Next i
        Dim j As Integer
        Dim strlen As Object
        Dim k As Integer
        strlen = Len(jmstring)
        For j = 1 To strlen
            k = j Mod 200
            ' Subtracts the same key digit that jmzcm added at each position, so mizcm(jmzcm(s))
            ' returns s.
            xstr = CStr(Asc(Mid(jmstring, j, 1)) - keyint(k))
            jmstr = jmstr & Chr(xstr)
        Next j
        mizcm = jmstr
    End Function

    Public Function gethardwaresn(ByVal hd As Integer) As String
        Dim ls As String
        ' When hd is 1, the value from PhysicalDrive.getcpuid is used. Any other value uses drive
        ' 0's serial number.
        If hd = 1 Then
            ls = LTrim(RTrim(PhysicalDrive.getcpuid))
        Else
            ls = LTrim(RTrim(PhysicalDrive.GetSerialNumber(0)))
            ' A blank serial, or one shorter than 4 characters, falls back to the network adapter
            ' text. Its colons are replaced with dashes.
            If (Trim(ls) = "") Or (Len(Trim(ls)) < 4) Then
                ls = LTrim(RTrim(PhysicalDrive.EnumNetworkAdapters))
                ls = Replace(ls, ":", "-")
            End If
        End If
        gethardwaresn = ls
    End Function
End Module
End Namespace
