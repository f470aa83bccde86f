' Stands in for Excel's object model (Microsoft.Office.Interop.Excel) over NPOI 2.4.1:
' the application, its workbook collection and the enumerations the program uses.

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlSearchDirection
        xlNext = 1
        xlPrevious = 2
    End Enum
    Public Enum XlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum
    Public Enum XlPasteType
        xlPasteAll = -4104
        xlPasteValues = -4163
        xlPasteFormulas = -4123
        xlPasteFormats = -4122
        xlPasteAllExceptBorders = 7
        xlPasteValuesAndNumberFormats = 12
    End Enum
    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum
    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum
    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum
    Public Enum XlFilterAction
        xlFilterCopy = 2
    End Enum
    Public Enum XlCellType
        xlCellTypeVisible = 12
    End Enum

    Public Interface _Application
        ReadOnly Property Workbooks As Workbooks
        ReadOnly Property Worksheets As Sheets
        Property DisplayAlerts As Boolean
        Property AlertBeforeOverwriting As Boolean
    End Interface

    Public Class Application
        Implements _Application
        Private ReadOnly books As Workbooks
        Private quitted As Boolean
        Friend Clip As Clip
        ' Find remembers LookAt, LookIn, SearchOrder and MatchCase between calls, as Excel does.
        Friend FindLookAt As Integer = XlLookAt.xlPart, FindLookIn As Integer = -4123, FindOrder As Integer = 1, FindCase As Boolean

        Private Shared live As Integer

        Public Sub New()
            books = New Workbooks(Me)
            Threading.Interlocked.Increment(live)
        End Sub

        ' How many applications were made and not quit: the Excel processes a user would see running.
        Public Shared ReadOnly Property Running As Integer
            Get
                Return live
            End Get
        End Property

        Friend Sub Alive()
            If quitted Then Throw New COMException("The object invoked has disconnected from its clients.", &H80010108)
        End Sub

        Public ReadOnly Property Workbooks As Workbooks Implements _Application.Workbooks
            Get
                Alive()
                Return books
            End Get
        End Property

        ' The sheets of the active workbook (the one last added, opened or left after a close).
        Public ReadOnly Property Worksheets As Sheets Implements _Application.Worksheets
            Get
                Alive()
                If books.List.Count = 0 Then Throw New COMException("No workbook is open.", &H800A03EC)
                Return books.Active.Sheets
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Alive()
                Return Me
            End Get
        End Property

        ' The Excel version whose files this writes (xlsx, 16384 columns).
        Public ReadOnly Property Version As String
            Get
                Alive()
                ' Always returns the fixed "16.0", whereas Excel reports the version that is
                ' actually installed.
                Return "16.0"
            End Get
        End Property

        ' Setting False (or 0) empties the clipboard, ending copy mode.
        Public WriteOnly Property CutCopyMode As Object
            Set(value As Object)
                Alive()
                If Not CBool(value) Then Clip = Nothing
            End Set
        End Property

        Public Property DisplayAlerts As Boolean = True Implements _Application.DisplayAlerts
        Public Property AlertBeforeOverwriting As Boolean = True Implements _Application.AlertBeforeOverwriting
        Public Property AskToUpdateLinks As Boolean = True
        Public Property EnableEvents As Boolean = True
        ''' <summary>
        ''' Only stores the flag and shows nothing, unlike Excel, where setting Visible to True
        ''' shows the application window.
        ''' </summary>
        Public Property Visible As Boolean

        ' Closes every workbook without saving and ends the application.
        Public Sub Quit()
            ' Unlike Excel, which asks whether to save changed workbooks while DisplayAlerts is
            ' True, this stub never reads DisplayAlerts here and discards changes without asking.
            Alive()
            For Each b In books.List.ToArray()
                b.Close(False)
            Next
            Clip = Nothing
            quitted = True
            Threading.Interlocked.Decrement(live)
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Friend ReadOnly App As Application
        Friend ReadOnly List As New List(Of Workbook)
        Friend Active As Workbook
        Private made As Integer

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                App.Alive()
                Return List.Count
            End Get
        End Property

        ' A new workbook (xlsx format) with one sheet, Sheet1, as Excel 2013 and later make it.
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            App.Alive()
            made += 1
            Dim b As New XSSFWorkbook()
            b.CreateSheet("Sheet1")
            Return Register(New Workbook(App, b, "Book" & made, "", ".xlsx", False))
        End Function

        Friend Function Register(w As Workbook) As Workbook
            List.Add(w)
            Active = w
            Return w
        End Function

        ' Reads a real .xls, .xlsx/.xlsm or .csv file; Password decrypts, ReadOnly keeps Save off the file.
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing,
                Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing,
                Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            ' UpdateLinks, Format, WriteResPassword, Delimiter, Editable, Notify, Local and
            ' CorruptLoad are accepted but never read here. Excel does use some of them, for
            ' example Delimiter when Format is 6.
            App.Alive()
            Dim full = Path.GetFullPath(Filename)
            For Each w In List
                If String.Equals(w.FullName, full, StringComparison.OrdinalIgnoreCase) Then Active = w : Return w
            Next
            Dim bytes = File.ReadAllBytes(full)
            Dim ext = Path.GetExtension(full).ToLowerInvariant()
            Dim ro = Given([ReadOnly]) AndAlso CBool([ReadOnly])
            Dim name = Path.GetFileName(full)
            If ext = ".csv" Then
                Dim b As New XSSFWorkbook()
                Dim sn = Path.GetFileNameWithoutExtension(full)
                b.CreateSheet(If(sn.Length > 31, sn.Substring(0, 31), sn))
                Dim w As New Workbook(App, b, name, full, ".csv", ro)
                ReadCsv(w.List(0), bytes)
                Return Register(w)
            End If
            Dim pwd = If(Given(Password), CStr(Password), Nothing)
            Dim bk As IWorkbook
            If bytes.Length >= 8 AndAlso bytes(0) = &HD0 AndAlso bytes(1) = &HCF Then
                Dim fs As New POIFSFileSystem(New MemoryStream(bytes))
                If fs.Root.HasEntry("EncryptedPackage") Then
                    bk = WorkbookFactory.Create(New MemoryStream(bytes), pwd)
                Else
                    NPOI.HSSF.Record.Crypto.Biff8EncryptionKey.CurrentUserPassword = pwd
                    Try
                        bk = New HSSFWorkbook(fs, True)
                    Finally
                        NPOI.HSSF.Record.Crypto.Biff8EncryptionKey.CurrentUserPassword = Nothing
                    End Try
                End If
            Else
                bk = New XSSFWorkbook(New MemoryStream(bytes))
            End If
            Dim own = If(TypeOf bk Is HSSFWorkbook, ".xls", If(ext = ".xlsm", ".xlsm", ".xlsx"))
            Dim wb As New Workbook(App, bk, name, full, own, ro)
            wb.Raw = bytes
            Return Register(wb)
        End Function
    End Class
End Namespace
