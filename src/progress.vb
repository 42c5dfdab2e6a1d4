''' <summary>
''' A form listing task items and their results in a read-only grid, which callers fill through
''' set_data: append mode adds a row with the next id and returns it, and update mode rewrites the
''' result of the row with that id. dt is built in the Load handler, so set_data needs the form
''' loaded first. The buttons open root's Score.txt or the startup folder's wolog.log in Notepad, or
''' close the form.
''' </summary>
Public Class progress
	Public dt As DataTable = Nothing
	Public root As String = ""
	Private Sub progress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		dt = New DataTable()
		Dim col As DataColumn = New DataColumn
		col.ColumnName = "項目"
		dt.Columns.Add(col)
		col = New DataColumn
		col.ColumnName = "結果"
		dt.Columns.Add(col)


		col = New DataColumn
		col.ColumnName = "id"
		col.DataType = Type.GetType("System.Int32")
		dt.Columns.Add(col)

		Dim dv As DataView = dt.DefaultView
		dv.AllowDelete = False
		dv.AllowEdit = False
		dv.AllowNew = False

		gv.DataSource = dv
		gv.Columns(0).Width = 170
		' The hidden third column is the id that set_data matches rows on.
		gv.Columns(2).Visible = False

	End Sub
	Public Function set_data(ByVal body As String, ByVal result As String, ByVal id As Integer, append As Boolean) As Integer

		If append Then
			Dim newid As Integer = 0
			Try
				' On an empty table max(id) yields DBNull, the conversion throws, and the first id
				' becomes 1; with ids 1 and 2 present, the next is 3.
				newid = Convert.ToInt32(dt.Compute("max(id)", "")) + 1
			Catch ex As Exception
				newid = 1
			End Try


			Dim newrow As DataRow = dt.NewRow()
			newrow("id") = newid
			newrow("項目") = body
			newrow("結果") = result
			dt.Rows.Add(newrow)
			' Lets the grid repaint while the caller keeps the UI thread busy.
			Application.DoEvents()
			Return newid
		Else

			' An unknown id changes nothing, and update mode always returns -1.
			Dim r() As DataRow = dt.Select("id=" & id)
			If r.Length > 0 Then
				r(0)("結果") = result
				Application.DoEvents()
			End If
		End If
           Return -1

	End Function

	Private Sub b1_Click(sender As Object, e As EventArgs) Handles b1.Click
		Dim file As String = root & "Score.txt"
		Shell("notepad.exe """ & file & """", AppWinStyle.NormalFocus)
	End Sub

	Private Sub b3_Click(sender As Object, e As EventArgs) Handles b3.Click
		Me.Close()
	End Sub

	Private Sub b2_Click(sender As Object, e As EventArgs) Handles b2.Click
		Shell("notepad.exe """ & Application.StartupPath & "\wolog.log""", AppWinStyle.NormalFocus)
	End Sub

	Private Sub Panel2_Paint(sender As Object, e As PaintEventArgs) Handles Panel2.Paint

	End Sub

	Private Sub gv_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles gv.CellContentClick

	End Sub
End Class
