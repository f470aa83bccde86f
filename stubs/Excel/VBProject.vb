' Stands in for Excel's object model (Microsoft.Office.Interop.Excel) over NPOI 2.4.1:
' a workbook's VBA project (Workbook.VBProject), read from the file's own VBA storage
' (MS-OVBA); a project emptied of all code is left out when the workbook is saved.

Namespace Microsoft.Office.Interop.Excel
    Public Class VBProject
        Private ReadOnly wb As Workbook
        Friend ReadOnly Items As New List(Of VBComponent)
        Friend Changed As Boolean
        Private ReadOnly comps As VBComponents

        Friend Sub New(wb As Workbook)
            Me.wb = wb
            comps = New VBComponents(Me)
            Dim root = VbaRoot(wb.Raw)
            If root Is Nothing Then
                ' No VBA storage: Excel shows the document modules of the workbook and its sheets, without code.
                Items.Add(New VBComponent(Me, "ThisWorkbook", 100, New List(Of String)))
                For Each w In wb.List
                    Items.Add(New VBComponent(Me, w.Name, 100, New List(Of String)))
                Next
                Return
            End If
            Dim kinds As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For Each l In Encoding.Default.GetString(ReadDoc(root, "PROJECT")).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim eq = l.IndexOf("="c)
                If eq < 0 Then Continue For
                Dim k = Array.IndexOf({"Module", "Class", "BaseClass", "Document"}, l.Substring(0, eq))
                If k >= 0 Then kinds(l.Substring(eq + 1).Split("/"c)(0)) = If(k = 3, 100, k + 1)
            Next
            Dim vba = CType(root.GetEntry("VBA"), DirectoryEntry)
            Dim d = Decompress(ReadDoc(vba, "dir"), 0)
            Dim p = 0, cp = 1252, name = "", stream = "", offset = 0, procedural = False
            While p + 6 <= d.Length
                Dim id = BitConverter.ToUInt16(d, p), sz = BitConverter.ToInt32(d, p + 2)
                p += 6
                If id = 9 Then sz = 6
                Dim enc = Encoding.GetEncoding(cp)
                Select Case id
                    Case 3 : cp = BitConverter.ToUInt16(d, p)
                    Case &H19 : name = enc.GetString(d, p, sz)
                    Case &H1A : stream = enc.GetString(d, p, sz)
                    Case &H31 : offset = BitConverter.ToInt32(d, p)
                    Case &H21 : procedural = True
                    Case &H22 : procedural = False
                    Case &H2B
                        Dim code = enc.GetString(Decompress(ReadDoc(vba, stream), offset))
                        Dim lines As New List(Of String)
                        For Each l In code.Split({vbCrLf}, StringSplitOptions.None)
                            If Not l.StartsWith("Attribute VB_") Then lines.Add(l)
                        Next
                        If lines.Count > 0 AndAlso lines(lines.Count - 1) = "" Then lines.RemoveAt(lines.Count - 1)
                        Dim t = 0
                        If Not kinds.TryGetValue(name, t) Then t = If(procedural, 1, 2)
                        Items.Add(New VBComponent(Me, name, t, lines))
                End Select
                p += sz
            End While
        End Sub

        Public ReadOnly Property VBComponents As VBComponents
            Get
                Dim unused = wb.B
                Return comps
            End Get
        End Property

        ' The VBA storage of an .xls file, or of the vbaProject.bin part of an .xlsm file; Nothing when there is none.
        Private Shared Function VbaRoot(raw As Byte()) As DirectoryEntry
            If raw Is Nothing OrElse raw.Length < 8 Then Return Nothing
            If raw(0) = &HD0 Then
                Dim fs As New POIFSFileSystem(New MemoryStream(raw))
                If Not fs.Root.HasEntry("_VBA_PROJECT_CUR") Then Return Nothing
                Return CType(fs.Root.GetEntry("_VBA_PROJECT_CUR"), DirectoryEntry)
            End If
            Using z As New ICSharpCode.SharpZipLib.Zip.ZipFile(New MemoryStream(raw))
                Dim e = z.GetEntry("xl/vbaProject.bin")
                If e Is Nothing Then Return Nothing
                Dim ms As New MemoryStream()
                z.GetInputStream(e).CopyTo(ms)
                ms.Position = 0
                Return New POIFSFileSystem(ms).Root
            End Using
        End Function

        Private Shared Function ReadDoc(dir As DirectoryEntry, name As String) As Byte()
            Dim e = CType(dir.GetEntry(name), DocumentEntry)
            Dim buf(e.Size - 1) As Byte
            Using s As New DocumentInputStream(e)
                s.ReadFully(buf)
            End Using
            Return buf
        End Function

        ' MS-OVBA 2.4.1 decompression of a compressed container starting at pos.
        Private Shared Function Decompress(d As Byte(), pos As Integer) As Byte()
            Dim o As New List(Of Byte)
            If d(pos) <> 1 Then Throw New InvalidDataException("Not a compressed VBA container.")
            pos += 1
            While pos + 1 < d.Length
                Dim hdr = d(pos) Or (CInt(d(pos + 1)) << 8)
                Dim chunkEnd = Math.Min(d.Length, pos + (hdr And &HFFF) + 3)
                pos += 2
                Dim start = o.Count
                If (hdr And &H8000) = 0 Then
                    For i = pos To chunkEnd - 1
                        o.Add(d(i))
                    Next
                    pos = chunkEnd
                End If
                While pos < chunkEnd
                    Dim flags = d(pos)
                    pos += 1
                    For bit = 0 To 7
                        If pos >= chunkEnd Then Exit For
                        If ((flags >> bit) And 1) = 0 Then
                            o.Add(d(pos)) : pos += 1
                        Else
                            Dim tok = d(pos) Or (CInt(d(pos + 1)) << 8)
                            pos += 2
                            Dim bc = 4
                            While (1 << bc) < o.Count - start
                                bc += 1
                            End While
                            Dim off = (tok >> (16 - bc)) + 1
                            For k = 1 To (tok And (&HFFFF >> bc)) + 3
                                o.Add(o(o.Count - off))
                            Next
                        End If
                    Next
                End While
            End While
            Return o.ToArray()
        End Function

        ' At save: a project left with no code and no standard, class or form modules is removed from the file.
        Friend Sub Strip()
            If Not Changed OrElse Items.Exists(Function(c) c.Type <> 100 OrElse c.Lines.Count > 0) Then Return
            Dim h = TryCast(wb.B, HSSFWorkbook)
            If h IsNot Nothing Then
                If h.RootDirectory.HasEntry("_VBA_PROJECT_CUR") Then DelTree(CType(h.RootDirectory.GetEntry("_VBA_PROJECT_CUR"), DirectoryEntry))
            Else
                Dim part = CType(wb.B, XSSFWorkbook).GetPackagePart()
                Dim rels As New List(Of NPOI.OpenXml4Net.OPC.PackageRelationship)
                For Each rel As NPOI.OpenXml4Net.OPC.PackageRelationship In part.GetRelationshipsByType("http://schemas.microsoft.com/office/2006/relationships/vbaProject")
                    rels.Add(rel)
                Next
                For Each rel In rels
                    Dim target = part.GetRelatedPart(rel)
                    part.RemoveRelationship(rel.Id)
                    part.Package.RemovePart(target)
                Next
            End If
            Changed = False
        End Sub

        Private Shared Sub DelTree(d As DirectoryEntry)
            For Each n In d.EntryNames.ToList()
                Dim e = d.GetEntry(n)
                If TypeOf e Is DirectoryEntry Then DelTree(CType(e, DirectoryEntry)) Else e.Delete()
            Next
            d.Delete()
        End Sub
    End Class

    Public Class VBComponents
        Implements IEnumerable
        Private ReadOnly prj As VBProject

        Friend Sub New(prj As VBProject)
            Me.prj = prj
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return prj.Items.Count
            End Get
        End Property

        ' 1-based index.
        Default Public ReadOnly Property Item(Index As Object) As VBComponent
            Get
                ' Only a number works here. Excel's VBComponents.Item also accepts a component's
                ' name, but this stub passes it to CInt, which fails.
                Dim i = CInt(Index)
                If i < 1 OrElse i > prj.Items.Count Then Throw New COMException("Subscript out of range", &H800A0009)
                Return prj.Items(i - 1)
            End Get
        End Property

        ' Removes a standard, class or form module; document modules cannot be removed.
        Public Sub Remove(VBComponent As VBComponent)
            If VBComponent.Type = 100 OrElse Not prj.Items.Remove(VBComponent) Then Throw New COMException("Invalid procedure call or argument", &H800A0005)
            prj.Changed = True
        End Sub

        ' Enumerates a snapshot, so components removed inside the loop do not disturb it.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return prj.Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class VBComponent
        Friend ReadOnly Lines As List(Of String)
        Private ReadOnly kind As Integer
        Private ReadOnly cm As CodeModule

        ''' <summary>
        ''' The name argument is dropped, so a component here has no Name, whereas Excel's
        ''' VBComponent exposes its Name.
        ''' </summary>
        Friend Sub New(prj As VBProject, name As String, kind As Integer, lines As List(Of String))
            Me.kind = kind : Me.Lines = lines
            cm = New CodeModule(Me, prj)
        End Sub

        ' 1 standard module, 2 class module, 3 form, 100 document (workbook or sheet) module.
        Public ReadOnly Property Type As Integer
            Get
                Return kind
            End Get
        End Property

        Public ReadOnly Property CodeModule As CodeModule
            Get
                Return cm
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only CountOfLines and DeleteLines are present, whereas Excel's CodeModule can also read,
    ''' insert and add lines.
    ''' </summary>
    Public Class CodeModule
        Private ReadOnly comp As VBComponent, prj As VBProject

        Friend Sub New(comp As VBComponent, prj As VBProject)
            Me.comp = comp : Me.prj = prj
        End Sub

        Public ReadOnly Property CountOfLines As Integer
            Get
                Return comp.Lines.Count
            End Get
        End Property

        Public Sub DeleteLines(StartLine As Integer, Optional Count As Integer = 1)
            If StartLine < 1 OrElse Count < 0 OrElse StartLine + Count - 1 > comp.Lines.Count Then Throw New COMException("Invalid procedure call or argument", &H800A0005)
            comp.Lines.RemoveRange(StartLine - 1, Count)
            If Count > 0 Then prj.Changed = True
        End Sub
    End Class
End Namespace
