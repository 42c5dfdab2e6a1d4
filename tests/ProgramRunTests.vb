''' <summary>
''' Starts BELSARIO.exe as the exam front end does: under mono, MONO_IOMAP=all, one unquoted command line
''' (Mono splits Arguments as a shell does, so each "\" goes in doubled).
''' </summary>
Public Class ProgramRunTests
    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly today As String = Date.Today.ToString("yyyyMMdd_")

    Private Function Run(ByVal line As String, ByVal output As String) As String
        Dim target As String = Path.Combine(bin, output)
        ' The output is deleted first, so a stale file cannot pass the test, and ReadAllText
        ' throws if the program never wrote a new one.
        File.Delete(target)
        ' Backslashes are doubled after {s} is replaced, so the sample path's own backslashes are
        ' doubled too.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(bin, "BELSARIO.exe") & """ " & line.Replace("{s}", Path.Combine(bin, "samples")).Replace("\", "\\"))
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            ' A run that hangs past 60 seconds is killed.
            If Not p.WaitForExit(60000) Then p.Kill()
        End Using
        Return File.ReadAllText(target)
    End Function

    <Theory>
    <InlineData("EXCEL 2013", "EXA01", "本題原始配分:60，實得總分為40", "EXA01.xlsx Sheet1!B2")>
    <InlineData("WORD2013", "WPA01", "本題原始配分:40，實得總分為30", "WPA01.docx 2")>
    <InlineData("POWERPOINT 2013", "PPA01", "本題原始配分:25，實得總分為15", "PPA01.pptx 2")>
    <InlineData("POWERPOINT2013", "PPB01", "本題原始配分:5，實得總分為0", "PPA01.thmx 1")>
    Public Sub PracticeRunWritesScoreTxtAndWrongItems(subject As String, question As String, totals As String, wrong As String)
        Dim score As String = Run("N|S001|Student|" & subject & "|1|-|{s}\std\" & question & "|{s}\stu|01 Sales|ClassA", "samples/stu/Score.txt")
        Assert.Contains(totals, score)
        Assert.Equal("第 01 題 錯誤項目:" & vbCrLf & wrong & vbCrLf, File.ReadAllText(Path.Combine(bin, "wolog.log")))
    End Sub

    <Fact>
    Public Sub ExamRunLogsScaledScore()
        Dim log As String = Run("Y|S002|Student|EXCEL2013|1|3|{s}\std\EXA01|{s}\stu|100|P01|E001", "T3OAScore.Log")
        ' Rescaling 40 of 60 to 100 gives 66.67, which is logged as 67.
        Assert.Contains("本題原始配分:60，實得總分為40，經配分調整後實得總分為67", log)
    End Sub

    <Theory>
    <InlineData("Y|S003|Student|EXCEL2013|1|3|{s}\std\EXA01|{s}\stu|abc|P01|E009", "S003_E009.log", "錯誤類型:System.InvalidCastException")>
    <InlineData("N|S004|Student|EXCEL2013|1|-|{s}\std\XXA01|{s}\stu|01 Sales|ClassA", "S004.log", "錯誤訊息:核分檔不存在")>
    Public Sub BrokenInputWritesErrorLog(line As String, logFile As String, message As String)
        ' "abc" where a number is expected causes the cast error, and a question folder that does
        ' not exist gives the missing-scoring-file message.
        Assert.Contains(message, Run(line, today & logFile))
    End Sub
End Class
