Imports System.Data.OleDb
Imports System.IO
Imports System.IO.Compression
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Presentation
Imports DocumentFormat.OpenXml.Spreadsheet
Imports A = DocumentFormat.OpenXml.Drawing
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace BELSARIOScore
    ''' <summary>
    ''' 依核分檔逐項比對學生檔與解密後的標準答案檔:每行 檔案序號|位置|配分
    ''' </summary>
    Public MustInherit Class CSF2013
        ''' <summary>
        ''' AppPath is joined straight onto "wolog.log", so it must already end with a path
        ''' separator. ansFile is the scoring file that ScoreFiles reads, and examin_number only
        ''' goes into the log header.
        ''' </summary>
        Public AppPath As String, ansFile As String, examin_number As String
        ''' <summary>
        ''' ScoreFiles adds one row per scored item to msg_dt, with three values: the item, its
        ''' result and a running 1-based count. It also moves progress in proportion to the items
        ''' done.
        ''' </summary>
        Public msg_dt As DataTable, progress As ProgressBar
        ''' <summary>
        ''' ScoreFiles adds to Score, eScore and outputStr without ever resetting them, so scoring
        ''' twice on one instance sums both runs.
        ''' </summary>
        Public outputStr As String = "", eScore As Single, Score As Single
        ''' <summary>
        ''' Opened documents are cached by path, so each file is opened once however many items
        ''' point at it; Close disposes them.
        ''' </summary>
        Private docs As New Dictionary(Of String, IDisposable)

        ''' <summary>
        ''' ReadValue casts the handle back to the concrete type, so each subclass's Open and
        ''' ReadValue must agree on what the handle is.
        ''' </summary>
        Protected MustOverride Function Open(ByVal path As String) As IDisposable
        Protected MustOverride Function ReadValue(ByVal doc As IDisposable, ByVal location As String) As String

        ''' <summary>
        ''' sFile and aFile are comma lists that run in parallel, so the same position in each names
        ''' the student file and its answer file.
        ''' </summary>
        Protected Sub ScoreFiles(ByVal sPath As String, ByVal aPath As String, ByVal sFile As String, ByVal aFile As String)
            Dim sFiles() As String = sFile.Split(","), aFiles() As String = aFile.Split(",")
            ' Skip(1) drops the header line of answer file names, and blank lines are ignored. An
            ' item line "2|Sheet1!B2|20" gives n = 1 (the second file of each list), location
            ' Sheet1!B2 and 20 points.
            Dim items = File.ReadAllLines(ansFile, System.Text.Encoding.UTF8).Skip(1).Where(Function(l) l.Trim <> "").ToList
            Dim wrong As String = ""
            For i As Integer = 0 To items.Count - 1
                Dim f() As String = items(i).Split("|")
                Dim n As Integer = CInt(f(0)) - 1
                Dim points As Single = CSng(f(2))
                ' The student file is opened as it is, while the answer file is first decrypted by
                ' DeCodeFile, and that decrypted path is the cache key.
                Dim stu As String = ReadValue(Doc(sPath & "\" & sFiles(n)), f(1))
                Dim ans As String = ReadValue(Doc(DeCodeFile(aPath & "\" & aFiles(n))), f(1))
                ' Both values are trimmed, but otherwise they must match exactly, including letter
                ' case.
                Dim result As String = If(stu.Trim = ans.Trim, "正確", "錯誤")
                ' Available points are counted whether or not the item is right.
                eScore += points
                If result = "正確" Then Score += points Else wrong &= sFiles(n) & " " & f(1) & vbCrLf
                outputStr &= sFiles(n) & " " & f(1) & " " & result & " " & points & vbCrLf
                msg_dt.Rows.Add(sFiles(n) & " " & f(1), result, msg_dt.Rows.Count + 1)
                ' With Maximum 100 and 4 items, the bar reads 50 after the second item.
                progress.Value = CInt(progress.Maximum * (i + 1) / items.Count)
                ' Letting queued window messages run keeps the dialog repainting during a long
                ' loop.
                Application.DoEvents()
            Next
            ' Each call overwrites wolog.log with only the wrong items of this question.
            File.WriteAllText(AppPath & "wolog.log", "第 " & examin_number & " 題 錯誤項目:" & vbCrLf & wrong, System.Text.Encoding.Default)
        End Sub

        ''' <summary>
        ''' 依EnCoderFiles的格式解密(第二個byte為密碼),存為.xxxx(.pot_為.potx,.thm_為.thmx),供KillFile刪除
        ''' </summary>
        Private Function DeCodeFile(ByVal encFile As String) As String
            Dim ext As String = Path.GetExtension(encFile).ToLower
            ' For example EXA01.xls_ becomes EXA01.xxxx and .pot_ becomes .potx; every other
            ' extension maps to .xxxx, so the subclass's Open alone decides how the content is
            ' read.
            Dim target As String = Path.ChangeExtension(encFile, If(ext = ".pot_", ".potx", If(ext = ".thm_", ".thmx", ".xxxx")))
            ' A path already in the cache was decrypted and opened before, so returning it lets
            ' Doc reuse the open handle without decrypting again.
            If docs.ContainsKey(target) Then Return target
            Dim b() As Byte = File.ReadAllBytes(encFile)
            Dim plain As New List(Of Byte)
            ' Every byte except the one at index 1 is XORed with byte 1, so an 8-byte file
            ' decrypts to 7 bytes.
            For i As Integer = 0 To b.Length - 1
                If i <> 1 Then plain.Add(b(i) Xor b(1))
            Next
            ' Any existing file at the target path is replaced.
            File.WriteAllBytes(target, plain.ToArray)
            Return target
        End Function

        Private Function Doc(ByVal path As String) As IDisposable
            ' Documents are opened lazily, on the first item that needs them.
            If Not docs.ContainsKey(path) Then docs(path) = Open(path)
            Return docs(path)
        End Function

        ''' <summary>
        ''' Call this after scoring; clearing the cache means a later Doc call reopens the files.
        ''' </summary>
        Public Sub Close()
            For Each d As IDisposable In docs.Values
                d.Dispose()
            Next
            docs.Clear()
        End Sub
    End Class

    Public Class CSFEXCEL2013
        Inherits CSF2013
        Public sXlsxPath As String, aXlsxPath As String, sXlsxFile As String, aXlsxFile As String

        Public Sub execScore()
            ScoreFiles(sXlsxPath, aXlsxPath, sXlsxFile, aXlsxFile)
        End Sub

        Protected Overrides Function Open(ByVal path As String) As IDisposable
            Return SpreadsheetDocument.Open(path, False)
        End Function

        ''' <summary>位置為 工作表!儲存格;共用字串取其文字,空白或不存在的儲存格為""</summary>
        Protected Overrides Function ReadValue(ByVal doc As IDisposable, ByVal location As String) As String
            Dim wb As WorkbookPart = CType(doc, SpreadsheetDocument).WorkbookPart
            Dim loc() As String = location.Split("!")
            ' First throws when no sheet has exactly that name, and a location without "!" fails
            ' on loc(1).
            Dim sh As Sheet = wb.Workbook.Descendants(Of Sheet)().First(Function(s) s.Name.Value = loc(0))
            Dim ws As WorksheetPart = CType(wb.GetPartById(sh.Id.Value), WorksheetPart)
            ' Every cell is scanned for an exact reference such as "B2".
            Dim c As Cell = ws.Worksheet.Descendants(Of Cell)().FirstOrDefault(Function(x) x.CellReference.Value = loc(1))
            If c Is Nothing OrElse c.CellValue Is Nothing Then Return ""
            If c.DataType IsNot Nothing AndAlso c.DataType.Value = CellValues.SharedString Then
                ' For a shared-string cell, the stored value is an index into the shared string
                ' table.
                Return wb.SharedStringTablePart.SharedStringTable.ElementAt(CInt(c.CellValue.Text)).InnerText
            End If
            ' Any other cell returns its stored text as is, for example a number's raw digits.
            Return c.CellValue.Text
        End Function
    End Class

    Public Class CSFWORD2013
        Inherits CSF2013
        Public sDocxPath As String, aDocxPath As String, sDocxFile As String, aDocxFile As String

        Public Sub execScore()
            ScoreFiles(sDocxPath, aDocxPath, sDocxFile, aDocxFile)
        End Sub

        Protected Overrides Function Open(ByVal path As String) As IDisposable
            Return WordprocessingDocument.Open(path, False)
        End Function

        ''' <summary>位置為本文第n段</summary>
        Protected Overrides Function ReadValue(ByVal doc As IDisposable, ByVal location As String) As String
            ' The number is 1-based and counts only the body's direct paragraphs, so paragraphs
            ' inside tables are not counted.
            Return CType(doc, WordprocessingDocument).MainDocumentPart.Document.Body.Elements(Of W.Paragraph)().ElementAt(CInt(location) - 1).InnerText
        End Function
    End Class

    Public Class CSFPPT2013
        Inherits CSF2013
        Public sPptxPath As String, aPptxPath As String, sPptxFile As String, aPptxFile As String

        Public Sub execScore()
            ScoreFiles(sPptxPath, aPptxPath, sPptxFile, aPptxFile)
        End Sub

        Protected Overrides Function Open(ByVal path As String) As IDisposable
            ' A .thmx theme is not opened as a presentation but read as a plain zip archive.
            If path.ToLower.EndsWith(".thmx") Then Return ZipFile.OpenRead(path)
            Return PresentationDocument.Open(path, False)
        End Function

        ''' <summary>位置為簡報中第n張投影片,取其文字;佈景主題(.thmx)取其名稱</summary>
        Protected Overrides Function ReadValue(ByVal doc As IDisposable, ByVal location As String) As String
            If TypeOf doc Is ZipArchive Then
                ' For a theme the location is ignored, and the value is the name attribute of
                ' theme1.xml's root element.
                Using s As Stream = CType(doc, ZipArchive).GetEntry("theme/theme/theme1.xml").Open()
                    Return XDocument.Load(s).Root.Attribute("name").Value
                End Using
            End If
            Dim p As PresentationPart = CType(doc, PresentationDocument).PresentationPart
            ' The slide number is 1-based, in the order of the presentation's slide list.
            Dim sid As SlideId = p.Presentation.SlideIdList.Elements(Of SlideId)().ElementAt(CInt(location) - 1)
            Dim sp As SlidePart = CType(p.GetPartById(sid.RelationshipId.Value), SlidePart)
            ' All text runs on the slide are joined with single spaces, in document order.
            Return String.Join(" ", sp.Slide.Descendants(Of A.Text)().Select(Function(t) t.Text))
        End Function
    End Class

    Public Class CSFACCESS2013
        Inherits CSF2013
        Public sAcdbPath As String, aAcdbPath As String, sAcdbFile As String, aAcdbFile As String

        Public Sub execScore()
            ScoreFiles(sAcdbPath, aAcdbPath, sAcdbFile, aAcdbFile)
        End Sub

        Protected Overrides Function Open(ByVal path As String) As IDisposable
            ' The connection is opened at once and stays open in the cache until Close.
            Dim cnn As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & path)
            cnn.Open()
            Return cnn
        End Function

        ''' <summary>位置為資料表名稱,取其所有資料列,每列的值以逗號連接</summary>
        Protected Overrides Function ReadValue(ByVal doc As IDisposable, ByVal location As String) As String
            Dim dt As New DataTable
            Using da As New OleDbDataAdapter("Select * From [" & location & "]", CType(doc, OleDbConnection))
                da.Fill(dt)
            End Using
            ' Rows are joined by CRLF and values by commas, so rows (1,a) and (2,b) give "1,a"
            ' CRLF "2,b".
            Return String.Join(vbCrLf, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
        End Function
    End Class
End Namespace
