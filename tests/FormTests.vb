''' <summary>
''' In-process tests of the forms and of Module1's file coders; one class, so that no two show forms at once.
''' </summary>
Public Class FormTests
    ''' <summary>
    ''' Every 300 ms the timer closes all open forms, so dialogs shown by the code under test
    ''' return; disposing the timer at the end of Using stops it.
    ''' </summary>
    Private Function CloseFormsSoon() As Timer
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   f.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub EnCoderFilesAndDeCoderFilesRoundTrip()
        ' The trailing "/" is there because the coder methods join folder and file names directly.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
        Directory.CreateDirectory(dir & "out")
        Dim data() As Byte = {80, 75, 3, 4, 0, 255, 7}
        File.WriteAllBytes(dir & "EXA01.xlsx", data)
        Using CloseFormsSoon()
            Module1.EnCoderFiles("EXA", "xlsx", dir, "EXA01.xlsx", dir, False)
            Module1.DeCoderFiles("EXA", "xls_", "xlsx", dir, "", dir & "out/", True)
            ' Decoding runs a second time into an output folder that already holds the file, and
            ' the assertions below hold after both runs.
            Module1.DeCoderFiles("EXA", "xls_", "xlsx", dir, "", dir & "out/", True)
        End Using
        Dim coded() As Byte = File.ReadAllBytes(dir & "EXA01.xls_")
        ' Encoding inserts one key byte at index 1, and that byte must lie between 3 and 253.
        Assert.Equal(data.Length + 1, coded.Length)
        Assert.InRange(coded(1), 3, 253)
        Assert.Equal(data, File.ReadAllBytes(dir & "out/EXA01.xlsx"))
    End Sub

    <Fact>
    Public Sub MainSavesNoScoreWhenScoringFails()
        Dim stu As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(stu)
        ' The private command line is set by reflection; the answer folder exists, but the student
        ' folder is empty, so reading a student file fails.
        GetType(Module1).GetField("strCommand", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing,
            "N|S005|Student|EXCEL 2013|1|-|" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", "std") & "\EXA01|" & stu & "|01 Sales|ClassA")
        Using CloseFormsSoon()
            Module1.Main()
        End Using
        Assert.False(File.Exists(Path.Combine(stu, "Score.txt")))
        ' The error log is named by the date and the student id, and records the exception type.
        Assert.Contains("錯誤類型:System.IO.FileNotFoundException", File.ReadAllText(Path.Combine(Application.StartupPath, Date.Today.ToString("yyyyMMdd_") & "S005.log")))
    End Sub

    <Fact>
    Public Sub ProgressDialogShowsRowsWithIdHidden()
        Using f As New progress
            f.Show()
            f.set_data("檢查核分檔是否存在", "完成", 0, True)
            f.set_data("EXA01.xlsx Sheet1!A1", "正確", 0, True)
            Assert.Equal(2, f.gv.Rows.Count)
            ' The third column holds the row id and stays hidden.
            Assert.False(f.gv.Columns(2).Visible)
            Assert.Equal("正確", f.gv.Rows(1).Cells(1).Value)
        End Using
    End Sub

    <Fact>
    Public Sub SetDataCountsIdsUpAndUpdatesOnlyKnownIds()
        ' Both form types are driven through late binding, so set_data and dt are checked on each.
        For Each f As Object In New Form() {New progress, New eProcess}
            f.Show()
            Assert.Equal(1, f.set_data("a", "開始檢查", 0, True))
            Assert.Equal(2, f.set_data("b", "開始檢查", 0, True))
            ' Updating an existing id returns -1 and rewrites that row's result, while unknown id
            ' 9 changes nothing.
            Assert.Equal(-1, f.set_data("a", "完成", 1, False))
            Assert.Equal(-1, f.set_data("c", "完成", 9, False))
            Dim dt As DataTable = f.dt
            Assert.Equal(New Object() {"完成", "開始檢查"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("結果")).ToArray)
            f.Close()
        Next
    End Sub
End Class
