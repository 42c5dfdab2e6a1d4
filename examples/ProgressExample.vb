Imports System.Windows.Forms

''' <summary>
''' The calling program's part: shows BELSARIO's results dialog for the student folder on the command line.
''' Built into BELSARIO's own folder, so that 開啟錯誤檔 finds the wolog.log that BELSARIO wrote there.
''' </summary>
Module ProgressExample
    Sub Main(ByVal args() As String)
        Dim dlg As New BELSARIO.progress
        dlg.root = args(0)
        dlg.Show()
        Dim id As Integer = dlg.set_data("評分", "開始", 0, True)
        dlg.set_data("評分", "完成", id, False)
        dlg.lab.Text = "評分完成"
        dlg.b1.Enabled = True
        dlg.b2.Enabled = True
        dlg.b3.Enabled = True
        Application.Run(dlg)
    End Sub
End Module
