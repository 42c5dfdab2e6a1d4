' Keeps a table of items and their results while scoring runs, either adding a row with the next
' id or updating a row's result by id. The Load handler must run first, because it creates the
' table that set_data writes to.
Option Explicit On

Public Class eProcess
    Public dt As DataTable = Nothing, root As String = ""
    Private i As Integer
    Public ans As String

    Private Sub eProcess_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        dt = New DataTable
        Dim ddc As New DataColumn
        ddc.ColumnName = "項目"
        dt.Columns.Add(ddc)
        ddc = New DataColumn
        ddc.ColumnName = "結果"
        dt.Columns.Add(ddc)
        ddc = New DataColumn
        ddc.ColumnName = "id"
        ddc.DataType = Type.GetType("System.Int32")
        dt.Columns.Add(ddc)

        ' Bound controls cannot add, edit or delete rows, but code changes still go through.
        Dim dv As DataView = dt.DefaultView
        dv.AllowDelete = False
        dv.AllowEdit = False
        dv.AllowNew = False

        Me.Text = "評分中…"
    End Sub

    Function set_data(ByVal body As String, ByVal result As String, ByVal id As Integer, ByVal append As Boolean) As Integer
        If append Then
            Dim newid As Integer = 0
            Try
                ' On an empty table max(id) is DBNull, which Convert.ToInt32 rejects, so the catch
                ' starts at 1; with ids 1 and 3, the next is 4.
                newid = Convert.ToInt32(dt.Compute("max(id)", "")) + 1
            Catch ex As Exception
                newid = 1
            End Try
            Dim p As DataRow = dt.NewRow
            p.Item("id") = newid
            p.Item("項目") = body
            p.Item("結果") = result
            dt.Rows.Add(p)
            Application.DoEvents()
            Return newid
        Else
            Dim s() As DataRow = dt.Select("id=" & id)
            If s.Length > 0 Then
                s(0).Item("結果") = result
                Application.DoEvents()
            End If
            ' Updates return -1 whether or not a row matched.
            Return -1
        End If
    End Function

    Private Sub pg_Click(sender As Object, e As System.EventArgs) Handles pg.Click

    End Sub
End Class
