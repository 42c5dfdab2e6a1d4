Imports BELVIFEN_rsa
Imports System.Data.OleDb
Imports System.IO
Module Module1
    ''' <summary>
    ''' (none)
    ''' </summary>
    Private pg As eProcess
    Private strNum As String
    Private strScoreFile As String
    Private strAnsFile As String
    Private strAnsFile1 As String
    Private bolEX2013 As Boolean
    Private bolWD2013 As Boolean
    Private bolPPT2013 As Boolean
    Private bolACCESS2013 As Boolean
    Private stcExamLibScore As ExamLibINFO
    ''' <summary>
    ''' Module-level list of standard answer file names with underscore extensions, filled only by
    ''' DeCodeANSFile and then used in its existence check. EnCoderFiles and DeCoderFiles each
    ''' declare a local of the same name, which hides this field inside those routines.
    ''' </summary>
    Private files() As String = Nothing
    Private stuans As String = ""
    ''' <summary>
    ''' Holds the value returned by pg.set_data when a check step starts, so the same value can be
    ''' passed back on the follow-up call that reports that step's outcome.
    ''' </summary>
    Private id As Integer = -1
    ''' <summary>
    ''' Command() returns the argument text after the executable name, read once when the module
    ''' initializes; GetExamLibINFO later splits it on "|".
    ''' </summary>
    Private strCommand As String = Command()

    ''' <summary>
    ''' Carries everything for one scoring run: fields parsed from the command line, derived answer
    ''' file paths, the file name lists built by DeCodeANSFile, and the scores and report text
    ''' written back by GetScore.
    ''' </summary>
    Public Structure ExamLibINFO
        Public PersonalID As String
        Public NameChi As String
        Public ExamType As String
        Public SubjectName As String
        Public ClassNo As String
        Public ClassName As String
        Public ExamLibNo As String
        Public ExamLibName As String
        Public Std_ANSFile1 As String
        Public Std_ANSFile2 As String
        Public Stu_ANSFile As String
        ''' <summary>
        ''' Comma-separated file names with plain extensions (for example xlsx); GetScore passes
        ''' them to the scorer as the student file names.
        ''' </summary>
        Public strFile As String
        ''' <summary>
        ''' The same list as strFile with each extension's last letter turned into "_", matching the
        ''' stored standard answer files; GetScore passes it as the standard-answer file names.
        ''' </summary>
        Public _strFile As String
        Public ExamPlaceNo As String
        Public ExamNo As String
        ''' <summary>
        ''' Full marks reported by the scorer (its eScore); this is the divisor GetExamScore uses to
        ''' scale RealScore.
        ''' </summary>
        Public Scoreconfiguration As Single
        ''' <summary>
        ''' Points this question is worth in an exam run, parsed from command field 8 only when
        ''' ExamType is "Y".
        ''' </summary>
        Public ScoreconfigurationForExam As Single
        Public RealScore As Single
        Public ExamScore As Single
        Public outputStr As String
    End Structure

    <STAThread()>
    Public Sub Main()
        ' The wait cursor stays on until GetScore finishes successfully and restores the default
        ' cursor.
        Cursor.Current = Cursors.WaitCursor

        Try
            ' The raw command is logged before anything is parsed, so a malformed command is still
            ' recorded even when parsing throws.
            WriteDebugLog(strCommand)
            ' Parsing must run first: every later step reads the normalized SubjectName, ExamType
            ' and paths it fills in. Each routine below receives this module field ByRef, so
            ' changes made by one step are seen by the next.
            GetExamLibINFO(strCommand, stcExamLibScore)
            '1. 關閉office物件
            KillOfficeProcess(stcExamLibScore)
            With stcExamLibScore
                '執行解密動作
                DeCodeANSFile(stcExamLibScore)

                '開始呼叫Core_Score執行評分動作
                GetScore(stcExamLibScore)

                WriteScoreLog(stcExamLibScore)
                ' The score is saved only after the log is written; an exception in any earlier
                ' step skips both the log and the database insert.
                SaveScore(stcExamLibScore)
            End With
        Catch ex As Exception
            ' Uses whatever fields were parsed before the failure; if ExamType was never set to
            ' "Y" or "N", WriteErrorLog writes nothing.
            WriteErrorLog(stcExamLibScore, strCommand, ex)
        End Try
    End Sub

    ''' <summary>
    ''' 檔案加密,存檔於root下
    ''' </summary>
    ''' <param name="FilnamePrefix">需要加密的檔案名字首</param>
    ''' <param name="Extension">需要加密的檔案副檔名</param>
    ''' <param name="SrcFolder">檔案存在的來源目錄</param>
    ''' <param name="Sourcefile">檔案名,在allFile為False時使用</param>
    ''' <param name="allFile">是否一次加密SrcFolder下所有符合FilnamePrefix的檔案</param>
    ''' <remarks></remarks>
    Public Sub EnCoderFiles(ByVal FilnamePrefix As String, ByVal Extension As String, ByVal SrcFolder As String, ByVal Sourcefile As String, ByVal TargetFolder As String, ByVal allFile As Boolean)
        Dim files() As String = Nothing
        If allFile = False Then
            ' ReDim files(1) makes two slots, but only slot 0 is filled. The Nothing check in the
            ' loop therefore stops after the single file. SrcFolder must end with a path
            ' separator, because it is joined to Sourcefile directly.
            ReDim files(1) : files(0) = SrcFolder & Sourcefile
        Else
            files = Directory.GetFiles(SrcFolder, FilnamePrefix & "*." & Extension)
        End If
        For i As Integer = 0 To files.Length - 1
            If files(i) Is Nothing Then Exit For
            Randomize(Second(Now))
            Dim bytKey As Byte = CByte((250 * Rnd()) + 3) '亂數產生3-253做為密碼
            ' Removing SrcFolder leaves the name relative to the source folder, so the output
            ' lands under TargetFolder with the same relative name.
            Dim targetFile = files(i).Replace(SrcFolder, "") '要寫入的檔案路徑
            ' Replaces only the last character of the extension: "xlsx" becomes "xls_", and
            ' "accdb" becomes "accd_".
            Dim eExtension As String = Extension.Substring(0, Extension.Length - 1) & "_"
            ' Replace acts on every occurrence of "." & Extension in the relative name, not only
            ' the final extension.
            targetFile = TargetFolder & targetFile.Replace("." & Extension, "." & eExtension) '寫入檔案為原副檔名最後一個字換成底線
            If File.Exists(targetFile) Then File.Delete(targetFile) '存在則刪除
            Dim Reader As New FileStream(files(i), FileMode.Open, FileAccess.Read)
            Dim FReader As New BinaryReader(Reader)
            ' CreateNew fails if the file exists, so the delete just above is required for
            ' repeated runs.
            Dim Writer As New FileStream(targetFile, FileMode.CreateNew)
            Dim FWriter As New BinaryWriter(Writer)
            Dim B As Byte, VByte As Byte

            FReader.BaseStream.Position = 0
            Dim Count As Integer = 0
            Try
                While True
                    ' Output layout is: byte 0 is the first input byte XORed with the key, byte 1
                    ' is the key itself, and every later byte is an input byte XORed with the key.
                    ' Example with key 7 and input 41 42 (hex): output is 46 07 45. An empty input
                    ' produces an empty output with no key byte.
                    If Count = 1 Then
                        FWriter.Write(bytKey)
                    Else
                        VByte = FReader.ReadByte
                        B = VByte Xor bytKey
                        FWriter.Write(B)
                    End If
                    ' Count is checked against 1 on every pass, so the key is inserted exactly
                    ' once, and no input byte is consumed on that pass.
                    Count += 1
                End While
            Catch ex As EndOfStreamException
            Finally
                ' The loop ends only when ReadByte throws EndOfStreamException at end of input.
                ' That exception is swallowed, and Finally closes both streams, which flushes the
                ' output.
                FReader.Close()
                FWriter.Close()
            End Try
        Next
        MessageBox.Show("OK")
    End Sub

    ''' <summary>
    ''' 檔案解密,存檔於root下
    ''' </summary>
    ''' <param name="FilnamePrefix">需要解密的檔案名字首</param>
    ''' <param name="eExtension">需要解密的檔案副檔名</param>
    ''' <param name="SrcFolder">檔案存在的來源目錄</param>
    ''' <param name="Sourcefile">檔案名,在allFile為False時使用</param>
    ''' <param name="allFile">是否一次解密SrcFolder下所有符合FilnamePrefix的檔案</param>
    ''' <remarks></remarks>
    Public Sub DeCoderFiles(ByVal FilnamePrefix As String, ByVal eExtension As String, ByVal dExtension As String, ByVal SrcFolder As String, ByVal Sourcefile As String, ByVal TargetFolder As String, ByVal allFile As Boolean)
        Dim files() As String = Nothing
        If allFile = False Then
            ReDim files(1) : files(0) = SrcFolder & Sourcefile
        Else
            '檔案經加密後副檔名為原副檔名後加底線_
            files = Directory.GetFiles(SrcFolder, FilnamePrefix & "*." & eExtension)
        End If
        For i As Integer = 0 To files.Length - 1
            If files(i) Is Nothing Then Exit For
            ' Same relative-name mapping as EnCoderFiles, reversed: "." & eExtension becomes "." &
            ' dExtension, for example ".xls_" to ".xlsx".
            Dim targetFile = files(i).Replace(SrcFolder, "") '要寫入的檔案路徑
            targetFile = TargetFolder & targetFile.Replace("." & eExtension, "." & dExtension) '寫入檔案為原副檔名去掉最後的底線
            If File.Exists(targetFile) Then File.Delete(targetFile) '存在則刪除
            Dim Reader As New FileStream(files(i), FileMode.Open, FileAccess.Read)
            Dim FReader As New BinaryReader(Reader)
            Dim Writer As New FileStream(targetFile, FileMode.CreateNew)
            Dim FWriter As New BinaryWriter(Writer)
            Dim B As Byte, VByte As Byte, bytKey As Byte
            FReader.BaseStream.Position = 0 '讀取檔的第一個byte
            Try
                ' Reverses the EnCoderFiles layout. Byte 0 is held until byte 1 supplies the key,
                ' then restored. Tracing the earlier example: 46 XOR 07 gives 41, the key 07 is
                ' dropped, and 45 XOR 07 gives 42. A one-byte input throws on the key read, so the
                ' output stays empty.
                VByte = FReader.ReadByte
                bytKey = FReader.ReadByte '讀取第二個byte資料
                FWriter.Write(VByte Xor bytKey) '第一個byte還原
                While True
                    VByte = FReader.ReadByte
                    B = VByte Xor bytKey
                    FWriter.Write(B)
                End While
            Catch ex As EndOfStreamException
            Finally
                FReader.Close()
                FWriter.Close()
            End Try
        Next
        MessageBox.Show("OK")
    End Sub

    ''' <summary>
    ''' Despite its name, this routine decrypts nothing. It opens the progress display, requires the
    ''' .ans file (Std_ANSFile2) to exist, and builds strFile, _strFile and the module-level files
    ''' list for the subject and exam type. It then checks that each listed standard answer file
    ''' exists beside Std_ANSFile1. Any missing file raises FileNotFoundException, which Main logs.
    ''' </summary>
    Private Sub DeCodeANSFile(ByRef tmpARGs As ExamLibINFO)
        Dim ansFilePath As String
        Dim ansFileParts() As String
        pg = New eProcess
        Select Case tmpARGs.ExamType
            Case "N"
                pg.lab.Text = "目前正在評 " & tmpARGs.SubjectName & " 第 " & tmpARGs.ExamLibNo & "  題"
            Case "Y"
                pg.lab.Text = "目前正在評 " & tmpARGs.SubjectName
        End Select
        Try
            ' Clearing is attempted but any failure is ignored, so a fresh display with nothing to
            ' clear does not stop scoring.
            pg.dt.Clear()
        Catch ex As Exception
        End Try
        pg.Show()
        id = pg.set_data("檢查核分檔是否存在", "開始檢查", 0, True)
        If Not File.Exists(tmpARGs.Std_ANSFile2) Then
            pg.set_data("檢查核分檔是否存在", "核分檔不存在", id, False)
            Throw New FileNotFoundException("核分檔不存在", tmpARGs.Std_ANSFile2)
        Else
            pg.set_data("檢查核分檔是否存在", "完成", id, False)
            ' For practice runs ("N"), file names come from tmpANS.files after SrcFile is set to
            ' the .ans path. For exam runs, the single name is taken from Std_ANSFile1 instead.
            Dim tmpANS As New anw
            Select Case tmpARGs.SubjectName.ToUpper
                Case "EXCEL 2013", "EXCEL2013"
                    tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                    Select Case tmpARGs.ExamType
                        Case "N"
                            tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                            tmpARGs.strFile = tmpANS.files 'xlsx
                            tmpARGs._strFile = tmpARGs.strFile.Replace("xlsx", "xls_")
                            files = tmpARGs._strFile.Split(",")
                        Case Else
                            ' stcExamLibScore here and tmpARGs are the same storage, because Main
                            ' passes this module field ByRef. Only the last path segment is kept,
                            ' for example "...\XL01\XLA01.xls_" becomes "XLA01.xlsx".
                            ansFilePath = stcExamLibScore.Std_ANSFile1.Replace("xls_", "xlsx")
                            ansFileParts = ansFilePath.Split("\")
                            tmpARGs.strFile = ansFileParts(ansFileParts.Length - 1)
                            tmpARGs._strFile = tmpARGs.strFile.Replace("xlsx", "xls_")
                            files = tmpARGs._strFile.Split(",")
                    End Select

                Case "WORD 2013", "WORD2013"
                    tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                    Select Case tmpARGs.ExamType
                        Case "N"
                            tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                            tmpARGs.strFile = tmpANS.files 'docx
                            tmpARGs._strFile = tmpARGs.strFile.Replace("docx", "doc_")
                            files = tmpARGs._strFile.Split(",")
                        Case Else
                            ' If tmpANS.files yields a single name, the exam run uses the
                            ' Std_ANSFile1 name, as Excel does. With several names, each is
                            ' rewritten to carry this question's number.
                            If tmpANS.files.Split(",").Length = 1 Then
                                ansFilePath = stcExamLibScore.Std_ANSFile1.Replace("doc_", "docx")
                                ansFileParts = ansFilePath.Split("\")
                                tmpARGs.strFile = ansFileParts(ansFileParts.Length - 1)
                                tmpARGs._strFile = tmpARGs.strFile.Replace("docx", "doc_")
                                files = tmpARGs._strFile.Split(",")
                            Else
                                tmpARGs.strFile = tmpANS.files 'docx
                                tmpARGs._strFile = tmpARGs.strFile.Replace("docx", "doc_")
                                files = tmpARGs._strFile.Split(",")
                                tmpARGs.strFile = ""
                                For FileIndex As Integer = 0 To files.Length - 1
                                    ' Names starting "WP" with two digits at positions 3–4 get
                                    ' those digits replaced by ExamLibNo padded to two digits. For
                                    ' example, "WPA03.doc_" with ExamLibNo "7" becomes
                                    ' "WPA07.doc_". Other names are kept unchanged.
                                    If files(FileIndex).Substring(0, 2) = "WP" And IsNumeric(files(FileIndex).Substring(3, 2)) = True Then
                                        files(FileIndex) = files(FileIndex).Substring(0, 3) & Right("00" & Trim(tmpARGs.ExamLibNo), 2) & files(FileIndex).Substring(5, files(FileIndex).Length - 5)
                                        tmpARGs.strFile = tmpARGs.strFile & files(FileIndex) & ","
                                    Else
                                        tmpARGs.strFile = tmpARGs.strFile & files(FileIndex) & ","
                                    End If
                                Next
                                ' Drops the trailing comma added by the loop. It then converts
                                ' "doc_" back to "docx" so that strFile and _strFile again differ
                                ' only in extension.
                                tmpARGs.strFile = tmpARGs.strFile.Substring(0, tmpARGs.strFile.Length - 1).Replace("doc_", "docx")
                                tmpARGs._strFile = tmpARGs.strFile.Replace("docx", "doc_")
                                files = tmpARGs._strFile.Split(",")
                            End If
                    End Select
                Case "POWERPOINT 2013", "POWERPOINT2013"
                    tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                    Select Case tmpARGs.ExamType
                        Case "N"
                            tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                            tmpARGs.strFile = tmpANS.files
                            tmpARGs._strFile = tmpARGs.strFile
                            ' IndexOf > 0 requires the extension text past position 0. The
                            ' replacements chain on _strFile so that a list mixing pptx, potx and
                            ' thmx names converts every kind.
                            If tmpARGs.strFile.IndexOf("pptx") > 0 Then tmpARGs._strFile = tmpARGs.strFile.Replace("pptx", "ppt_")
                            If tmpARGs.strFile.IndexOf("potx") > 0 Then tmpARGs._strFile = tmpARGs._strFile.Replace("potx", "pot_")
                            If tmpARGs.strFile.IndexOf("thmx") > 0 Then tmpARGs._strFile = tmpARGs._strFile.Replace("thmx", "thm_")
                            files = tmpARGs._strFile.Split(",")
                        Case Else
                            ' GetSTDAnsFileName always gives PowerPoint standard files a ".ppt_"
                            ' extension, so the first of these three lines is the one that sets
                            ' ansFileParts.
                            If stcExamLibScore.Std_ANSFile1.IndexOf("ppt_") > 0 Then ansFilePath = stcExamLibScore.Std_ANSFile1.Replace("ppt_", "pptx") : ansFileParts = ansFilePath.Split("\")
                            If stcExamLibScore.Std_ANSFile1.IndexOf("pot_") > 0 Then ansFilePath = stcExamLibScore.Std_ANSFile1.Replace("pot_", "potx") : ansFileParts = ansFilePath.Split("\")
                            If stcExamLibScore.Std_ANSFile1.IndexOf("thm_") > 0 Then ansFilePath = stcExamLibScore.Std_ANSFile1.Replace("thm_", "thmx") : ansFileParts = ansFilePath.Split("\")
                            tmpARGs.strFile = ansFileParts(ansFileParts.Length - 1)
                            ' Here each replacement starts from strFile, which holds a single
                            ' name, so at most one of the three lines changes it.
                            If tmpARGs.strFile.IndexOf("pptx") > 0 Then tmpARGs._strFile = tmpARGs.strFile.Replace("pptx", "ppt_")
                            If tmpARGs.strFile.IndexOf("potx") > 0 Then tmpARGs._strFile = tmpARGs.strFile.Replace("potx", "pot_")
                            If tmpARGs.strFile.IndexOf("thmx") > 0 Then tmpARGs._strFile = tmpARGs.strFile.Replace("thmx", "thm_")
                            files = tmpARGs._strFile.Split(",")
                    End Select
                Case "ACCESS 2013", "ACCESS2013"
                    tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                    Select Case tmpARGs.ExamType
                        Case "N"
                            tmpANS.SrcFile = tmpARGs.Std_ANSFile2
                            tmpARGs.strFile = tmpANS.files 'accdb
                            tmpARGs._strFile = tmpARGs.strFile.Replace("accdb", "accd_")
                            files = tmpARGs._strFile.Split(",")
                        Case Else
                            ansFilePath = stcExamLibScore.Std_ANSFile1.Replace("accd_", "accdb")
                            ansFileParts = ansFilePath.Split("\")
                            tmpARGs.strFile = ansFileParts(ansFileParts.Length - 1)
                            tmpARGs._strFile = tmpARGs.strFile.Replace("accdb", "accd_")
                            files = tmpARGs._strFile.Split(",")
                    End Select
            End Select
            For i As Integer = 0 To files.Length - 1
                ' The standard answer files are looked up in the folder that holds Std_ANSFile1,
                ' using the underscore names in files.
                Dim tmpFile As String = New FileInfo(tmpARGs.Std_ANSFile1).Directory.FullName
                id = pg.set_data("檢查標準答案檔是否存在", "開始檢查", 0, True)
                If Not File.Exists(tmpFile & "\" & files(i)) Then
                    pg.set_data("檢查核分檔是否存在", "標準答案檔不存在", id, False)
                    Throw New FileNotFoundException("標準答案檔不存在", tmpFile & "\" & files(i))
                End If
            Next
            ' Reports completion using the id of the last file checked; it is reached only if no
            ' file was missing.
            pg.set_data("檢查核分檔是否存在", "完成", id, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs the scorer class for the subject. The student folder comes from Stu_ANSFile and the
    ''' standard folder from Std_ANSFile1, with the .ans file path and the names from DeCodeANSFile.
    ''' The scorer's report text and scores are copied back into tmpARGs. KillFile then cleans both
    ''' folders, and exam runs get a scaled score. A subject outside the four cases leaves all
    ''' scores at 0.
    ''' </summary>
    Private Sub GetScore(ByRef tmpARGs As ExamLibINFO)
        Try
            pg.root = Application.StartupPath
            Select Case tmpARGs.SubjectName.ToUpper
                Case "EXCEL 2013", "EXCEL2013"
                    Dim core_excel As New BELSARIOScore.CSFEXCEL2013
                    core_excel.AppPath = Application.StartupPath & "\"
                    ' Stu_ANSFile always ends with "\" (see GetExamLibINFO), so FileInfo's
                    ' Directory is that folder itself: "D:\Stu\" gives "D:\Stu".
                    core_excel.sXlsxPath = New IO.FileInfo(tmpARGs.Stu_ANSFile).Directory.FullName
                    core_excel.aXlsxPath = New IO.FileInfo(tmpARGs.Std_ANSFile1).Directory.FullName
                    ' Student files are named with plain extensions (strFile), while standard
                    ' answers use the underscore names (_strFile).
                    core_excel.sXlsxFile = tmpARGs.strFile
                    core_excel.aXlsxFile = tmpARGs._strFile
                    core_excel.ansFile = tmpARGs.Std_ANSFile2
                    core_excel.msg_dt = pg.dt
                    core_excel.examin_number = tmpARGs.ExamLibNo
                    core_excel.progress = pg.pg
                    core_excel.execScore()
                    tmpARGs.outputStr = core_excel.outputStr

                    ' eScore becomes the full marks and Score the marks earned; both feed
                    ' GetExamScore and the saved record.
                    tmpARGs.Scoreconfiguration = core_excel.eScore
                    tmpARGs.RealScore = core_excel.Score
                    core_excel.Close()
                    ' Runs after Close so the scorer is finished with both folders before files
                    ' are deleted.
                    KillFile(core_excel.aXlsxPath, core_excel.sXlsxPath)
                Case "WORD 2013", "WORD2013"
                    Dim core_word As New BELSARIOScore.CSFWORD2013

                    core_word.AppPath = Application.StartupPath & "\"
                    core_word.sDocxPath = New IO.FileInfo(tmpARGs.Stu_ANSFile).Directory.FullName
                    core_word.aDocxPath = New IO.FileInfo(tmpARGs.Std_ANSFile1).Directory.FullName
                    core_word.sDocxFile = tmpARGs.strFile
                    core_word.aDocxFile = tmpARGs._strFile
                    core_word.ansFile = tmpARGs.Std_ANSFile2
                    core_word.msg_dt = pg.dt
                    core_word.examin_number = tmpARGs.ExamLibNo
                    core_word.progress = pg.pg
                    core_word.execScore()
                    tmpARGs.outputStr = core_word.outputStr
                    tmpARGs.Scoreconfiguration = core_word.eScore
                    tmpARGs.RealScore = core_word.Score

                    core_word.Close()
                    KillFile(core_word.aDocxPath, core_word.sDocxPath)
                Case "POWERPOINT 2013", "POWERPOINT2013"
                    Dim core_ppt As New BELSARIOScore.CSFPPT2013

                    core_ppt.AppPath = Application.StartupPath & "\"
                    core_ppt.sPptxPath = New IO.FileInfo(tmpARGs.Stu_ANSFile).Directory.FullName
                    core_ppt.aPptxPath = New IO.FileInfo(tmpARGs.Std_ANSFile1).Directory.FullName
                    core_ppt.sPptxFile = tmpARGs.strFile
                    core_ppt.aPptxFile = tmpARGs._strFile
                    core_ppt.ansFile = tmpARGs.Std_ANSFile2
                    core_ppt.msg_dt = pg.dt
                    core_ppt.examin_number = tmpARGs.ExamLibNo
                    core_ppt.progress = pg.pg
                    core_ppt.execScore()
                    tmpARGs.outputStr = core_ppt.outputStr

                    tmpARGs.Scoreconfiguration = core_ppt.eScore
                    tmpARGs.RealScore = core_ppt.Score

                    core_ppt.Close()
                    KillFile(core_ppt.aPptxPath, core_ppt.sPptxPath)
                Case "ACCESS 2013", "ACCESS2013"
                    Dim core_acc As New BELSARIOScore.CSFACCESS2013

                    core_acc.AppPath = Application.StartupPath & "\"
                    core_acc.sAcdbPath = New IO.FileInfo(tmpARGs.Stu_ANSFile).Directory.FullName
                    core_acc.aAcdbPath = New IO.FileInfo(tmpARGs.Std_ANSFile1).Directory.FullName
                    core_acc.sAcdbFile = tmpARGs.strFile
                    core_acc.aAcdbFile = tmpARGs._strFile
                    core_acc.ansFile = tmpARGs.Std_ANSFile2
                    core_acc.msg_dt = pg.dt
                    core_acc.examin_number = tmpARGs.ExamLibNo
                    core_acc.progress = pg.pg
                    core_acc.execScore()
                    tmpARGs.outputStr = core_acc.outputStr

                    tmpARGs.Scoreconfiguration = core_acc.eScore
                    tmpARGs.RealScore = core_acc.Score

                    core_acc.Close()
                    KillFile(core_acc.aAcdbPath, core_acc.sAcdbPath)
            End Select
            ' Only exam runs get a scaled score; practice runs keep ExamScore at 0 and save the
            ' raw scores instead.
            If tmpARGs.ExamType = "Y" Then tmpARGs.ExamScore = GetExamScore(tmpARGs.Scoreconfiguration, tmpARGs.RealScore, tmpARGs.ScoreconfigurationForExam)
            pg.lab.Text &= "，評分完成"
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' The message is shown, then the exception is rethrown so that Main writes the error
            ' log and skips saving.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a standard answer path inside the given folder. The file name is the folder's first
    ''' two characters, then "A", then its last two characters. intFileType 1 picks the subject's
    ''' underscore extension; 2 picks ".ans". Any other type or subject leaves the extension empty.
    ''' </summary>
    Private Function GetSTDAnsFileName(ByVal tmpSTDAnsFilePath As String, ByVal intFileType As Integer) As String
        Dim strSplit() As String
        Dim strExtendion As String
        Dim strSTD_ANSFile As String

        ' A trailing "\" is removed so that the last Split element is the folder name rather than
        ' an empty string.
        If Right(tmpSTDAnsFilePath.Trim, 1) = "\" Then tmpSTDAnsFilePath = tmpSTDAnsFilePath.Trim.Substring(0, tmpSTDAnsFilePath.Trim.Length - 1)

        strSplit = tmpSTDAnsFilePath.Split("\")

        Select Case intFileType
            Case 1
                ' This runs while GetExamLibINFO is still filling the module field. SubjectName is
                ' already upper-cased but not yet normalized, so both spellings are matched.
                Select Case stcExamLibScore.SubjectName.ToUpper

                    Case "EXCEL 2013", "EXCEL2013"
                        strExtendion = ".xls_"
                    Case "WORD 2013", "WORD2013"
                        strExtendion = ".doc_"
                    Case "POWERPOINT 2013", "POWERPOINT2013"
                        strExtendion = ".ppt_"
                    Case "ACCESS 2013", "ACCESS2013"
                        strExtendion = ".accd_"
                End Select
            Case 2
                strExtendion = ".ans"
        End Select

        ' Example: "D:\Bank\XL01\" with type 1 for Excel gives "D:\Bank\XL01\XLA01.xls_", and with
        ' type 2 gives "D:\Bank\XL01\XLA01.ans".
        strSTD_ANSFile = tmpSTDAnsFilePath &
                                        "\" & Left(strSplit(UBound(strSplit)), 2) & _
                                        "A" & Right(strSplit(UBound(strSplit)), 2) & _
                                        strExtendion

        Return strSTD_ANSFile
    End Function

    ''' <summary>
    ''' Fields by position: 0 exam type, 1 personal ID, 2 name, 3 subject, 4 class number, 5
    ''' question number (exam only), 6 standard answer folder, 7 student folder, 8 question name or
    ''' exam points, 9 class name or exam place, 10 exam number. An exam run needs 11 fields and a
    ''' practice run 10; fewer raise IndexOutOfRangeException.
    ''' </summary>
    Private Sub GetExamLibINFO(ByVal tmpCommand As String, ByRef stcExamLibScore As ExamLibINFO)
        Dim tmpARG() As String

        tmpARG = tmpCommand.Split("|")
        stcExamLibScore.PersonalID = tmpARG(1)
        stcExamLibScore.NameChi = tmpARG(2)
        stcExamLibScore.ExamType = tmpARG(0).ToUpper
        stcExamLibScore.SubjectName = tmpARG(3).ToUpper
        stcExamLibScore.ClassNo = tmpARG(4)
        stcExamLibScore.ClassName = tmpARG(9)
        stcExamLibScore.ExamLibName = tmpARG(8)
        Select Case stcExamLibScore.ExamType
            Case "Y"
                stcExamLibScore.ExamLibNo = tmpARG(5)
            Case "N"
                ' For practice runs, the question number is the first space-separated word of
                ' field 8; for example, "03 Chart" gives "03".
                stcExamLibScore.ExamLibNo = stcExamLibScore.ExamLibName.Split(" ")(0)
        End Select
        stcExamLibScore.Std_ANSFile1 = GetSTDAnsFileName(tmpARG(6), 1)
        stcExamLibScore.Std_ANSFile2 = GetSTDAnsFileName(tmpARG(6), 2)
        ' Guarantees a trailing separator, which GetScore relies on when it takes the folder from
        ' this path.
        If Right(tmpARG(7).Trim, 1) = "\" Then
            stcExamLibScore.Stu_ANSFile = tmpARG(7)
        Else
            stcExamLibScore.Stu_ANSFile = tmpARG(7) & "\"
        End If

        ' Both spellings map to the spaced form, so later code can compare against "EXCEL 2013"
        ' and similar.
        Select Case stcExamLibScore.SubjectName.ToUpper
            Case "EXCEL 2013", "EXCEL2013"
                stcExamLibScore.SubjectName = "EXCEL 2013"
            Case "WORD 2013", "WORD2013"
                stcExamLibScore.SubjectName = "WORD 2013"
            Case "POWERPOINT 2013", "POWERPOINT2013"
                stcExamLibScore.SubjectName = "POWERPOINT 2013"
            Case "ACCESS 2013", "ACCESS2013"
                stcExamLibScore.SubjectName = "ACCESS 2013"
        End Select
        If stcExamLibScore.ExamType.ToUpper = "Y" Then
            stcExamLibScore.ExamPlaceNo = tmpARG(9)
            stcExamLibScore.ExamNo = tmpARG(10)
            ' In an exam run, field 8 is the question's point value. CSng follows the current
            ' culture and throws on non-numeric text.
            stcExamLibScore.ScoreconfigurationForExam = CSng(tmpARG(8))
        End If
    End Sub

    ''' <summary>
    ''' Scales the earned score to the exam's point value and rounds halves away from zero. Example:
    ''' full marks 20, earned 15, worth 10 gives 10 × 0.75 = 7.5, which rounds to 8.
    ''' </summary>
    Private Function GetExamScore(ByVal tmpScoreconfiguration As Single, ByVal tmpRealScore As Single, ByVal tmpScoreconfigurationForExam As Single) As Single
        Dim tmpExamScore As Integer

        Try
            tmpExamScore = CInt(Math.Round(tmpScoreconfigurationForExam * (tmpRealScore / tmpScoreconfiguration), 0, MidpointRounding.AwayFromZero))
            Return tmpExamScore
        Catch ex As Exception
            ' A zero full-marks value makes the Single division Infinity or NaN, so CInt throws.
            ' Execution then leaves the function without a Return, and the result is the default
            ' 0.
            tmpExamScore = 0
        End Try
    End Function

    ''' <summary>
    ''' Exam runs append to T3OAScore.Log in the program folder and include the scaled score.
    ''' Practice runs overwrite Score.txt in the student folder with the raw scores only. Text is
    ''' written in the system's default ANSI code page.
    ''' </summary>
    Private Sub WriteScoreLog(ByRef tmpARGs As ExamLibINFO)
        Dim strWtire As StreamWriter

        strWtire = Nothing
        Select Case tmpARGs.ExamType
            Case "Y"
                strWtire = New StreamWriter(Application.StartupPath & "\T3OAScore.Log", True, System.Text.Encoding.Default)
                strWtire.WriteLine("本次評分題號：" & tmpARGs.SubjectName & " 第 " & tmpARGs.ExamLibNo & "  題")
                strWtire.WriteLine("評分日期:" & Date.Now)
                strWtire.WriteLine(tmpARGs.outputStr)
                strWtire.WriteLine("本題原始配分:" & tmpARGs.Scoreconfiguration & "，實得總分為" & tmpARGs.RealScore & "，經配分調整後實得總分為" & tmpARGs.ExamScore)
            Case "N"
                strWtire = New StreamWriter(tmpARGs.Stu_ANSFile & "\Score.txt", False, System.Text.Encoding.Default)
                strWtire.WriteLine("本次評分題號：" & tmpARGs.SubjectName & " 第 " & tmpARGs.ExamLibNo & "  題")
                strWtire.WriteLine("評分日期:" & Date.Now)
                strWtire.WriteLine(tmpARGs.outputStr)
                strWtire.WriteLine("本題原始配分:" & tmpARGs.Scoreconfiguration & "，實得總分為" & tmpARGs.RealScore)
        End Select
        strWtire.WriteLine("")
        strWtire.Close()
    End Sub

    ''' <summary>
    ''' Appends to a per-day log in the program folder, named yyyyMMdd_ plus the personal ID, plus
    ''' "_" and the exam number for exam runs. The entry records the message, source, exception
    ''' type, raw command and stack trace.
    ''' </summary>
    Private Sub WriteErrorLog(ByRef tmpARGs As ExamLibINFO, ByVal tmpCommand As String, ByVal tmpEX As Exception)
        Dim strLogFile As String
        Dim strWtire As StreamWriter

        strLogFile = Nothing
        strWtire = Nothing
        Select Case tmpARGs.ExamType
            Case "Y"
                strLogFile = Date.Today.ToString("yyyyMMdd_") & tmpARGs.PersonalID & "_" & tmpARGs.ExamNo & ".log"
            Case "N"
                strLogFile = Date.Today.ToString("yyyyMMdd_") & tmpARGs.PersonalID & ".log"
        End Select
        ' A VB comparison of a string with Nothing treats Nothing as an empty string, so this is
        ' true only when a name was built, that is, when ExamType was "Y" or "N".
        If strLogFile <> Nothing Then
            strWtire = New StreamWriter(Application.StartupPath & "\" & strLogFile, True, System.Text.Encoding.Default)
            strWtire.WriteLine("本次評分題號：" & tmpARGs.SubjectName & " 第 " & tmpARGs.ExamLibNo & "  題")
            strWtire.WriteLine("評分日期:" & Date.Today.ToString("yyyy/MM/dd"))
            strWtire.WriteLine("錯誤訊息:" & tmpEX.Message)
            strWtire.WriteLine("錯誤物件:" & tmpEX.Source.ToString)
            strWtire.WriteLine("錯誤類型:" & tmpEX.GetType.ToString)
            strWtire.WriteLine("參考資料:" & tmpCommand)
            strWtire.WriteLine("進階錯誤訊息:")
            strWtire.WriteLine(tmpEX.StackTrace.ToString)
            strWtire.WriteLine("")
            strWtire.Close()
        End If
    End Sub

    ''' <summary>
    ''' Exam runs insert the scaled score into OAANS in Temp\ans.mdb with Status 'Y'. Practice runs
    ''' insert the full and earned scores into STD_Score in TQCscore.mdb, stamped by the database's
    ''' Now().
    ''' </summary>
    Private Sub SaveScore(ByVal tmpARGs As ExamLibINFO)
        Dim CN_Source As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\Temp\ans.mdb;Persist Security Info=False;Jet OLEDB:Database Password=<ANS_DB_PASSWORD>"
        Dim CN_Target As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Application.StartupPath & "\TQCscore.mdb;Persist Security Info=False;Jet OLEDB:Database Password=<SCORE_DB_PASSWORD>"
        Dim tmpSQL As String

        Select Case tmpARGs.ExamType
            Case "Y"
                tmpSQL = "Insert Into OAANS(ExamplaceNo,ExamNo,ID,ExamID,Score,Status) Values(?,?,?,?,?,'Y')"
                ' OleDb binds "?" placeholders by position, so these arguments must stay in the
                ' column order of the INSERT.
                RunSQLCommand(tmpSQL, CN_Source, tmpARGs.ExamPlaceNo, tmpARGs.ExamNo, tmpARGs.PersonalID, tmpARGs.ExamLibNo, Val(tmpARGs.ExamScore))
            Case "N"
                tmpSQL = "Insert Into STD_Score(AP,FileNum,ID,StuName,SourceScore,FinalScore,Topic,TestDay) Values(?,?,?,?,?,?,?,Now())"
                RunSQLCommand(tmpSQL, CN_Target, tmpARGs.SubjectName, tmpARGs.ExamLibNo, tmpARGs.PersonalID, tmpARGs.NameChi, tmpARGs.Scoreconfiguration, tmpARGs.RealScore, tmpARGs.ClassName)
        End Select

    End Sub

    Private Function RunSQLCommand(ByVal tmpSQL As String, ByVal tmpCN As String, ByVal ParamArray tmpParams() As Object) As Object
        Using cnn As New OleDbConnection(tmpCN)
            cnn.Open()
            Dim cmd As New OleDbCommand(tmpSQL, cnn)
            For Each tmpParam As Object In tmpParams
                ' Each value becomes a positional parameter, and a Nothing value is sent as an
                ' empty string. The function always returns Nothing; Using closes the connection
                ' even if the insert throws.
                cmd.Parameters.AddWithValue("?", If(tmpParam, ""))
            Next
            cmd.ExecuteNonQuery()
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' 關閉Office程序
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub KillOfficeProcess(ByVal tmpARGs As ExamLibINFO)
        Dim eList() As Process
        ' Runs after GetExamLibINFO, so SubjectName is already in the spaced form. Every running
        ' process of the matching application is killed before scoring starts.
        Select Case tmpARGs.SubjectName
            Case "EXCEL 2013", "EXCEL2013"
                eList = Process.GetProcessesByName("EXCEL")
            Case "WORD 2013", "WORD2013"
                eList = Process.GetProcessesByName("WINWORD")
            Case "POWERPOINT 2013", "POWERPOINT2013"
                eList = Process.GetProcessesByName("POWERPNT")
            Case "ACCESS 2013", "ACCESS2013"
                eList = Process.GetProcessesByName("MSACCESS")
        End Select
        If eList.Length > 0 Then
            For i As Integer = 0 To eList.Length - 1
                eList(i).Kill()
            Next
        End If
    End Sub

    Private Sub WriteDebugLog(ByVal tmpCommand As String)
        Dim strWtire As StreamWriter

        ' Overwrites the file on each run (append is False), so it holds only the latest command.
        strWtire = New StreamWriter(Application.StartupPath & "\tmpDebug.Log", False, System.Text.Encoding.Default)
        strWtire.WriteLine(tmpCommand)
        strWtire.WriteLine("")
        strWtire.Close()
    End Sub

    ''' <summary>
    ''' 刪除過程中會用到的檔案
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub KillFile(ByVal tmpaANSPath As String, ByVal tmpsANSPath As String)
        ' Deletes, from the top level of each folder only, files whose extension exactly matches
        ' one of three strings per folder. FileInfo.Extension keeps the dot and the original
        ' casing, so ".THMX" would not match.
        Dim tmpFiles() As String
        Dim tmpFile As FileInfo

        tmpFiles = Directory.GetFiles(tmpaANSPath) '標準答案檔
        For Each tmpFullPath As String In tmpFiles
            tmpFile = New FileInfo(tmpFullPath)
            If tmpFile.Extension = ".xxxx" Or tmpFile.Extension = ".thmx" Or tmpFile.Extension = ".potx" Then
                File.Delete(tmpFullPath)
            End If
        Next

        tmpFiles = Directory.GetFiles(tmpsANSPath) '學生檔
        For Each tmpFullPath As String In tmpFiles
            tmpFile = New FileInfo(tmpFullPath)
            If tmpFile.Extension = ".abcd" Or tmpFile.Extension = ".abce" Or tmpFile.Extension = ".abcf" Then
                File.Delete(tmpFullPath)
            End If
        Next
    End Sub

End Module
