' A form with a grid: a merged text column and a merged Boolean column, an image, two groups of
' two levels, and rows and cells selected so that a merge is partly selected.
' With --screenshot <file.png> it draws the form into that file and exits.
Module Program
	#Region "Main"
	<STAThread>
	Sub Main(ByVal args() As String)
		Dim form As New Form
		form.Text = "Grid example"
		form.ClientSize = New Size(420, 400)

		Dim grid As New UltraGrid
		grid.Dock = DockStyle.Fill
		form.Controls.Add(grid)
		grid.DataSource = CreateTable()

		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		band.Columns("City").MergedCellStyle = MergedCellStyle.Always
		band.Columns("Active").MergedCellStyle = MergedCellStyle.Always

		' Person: Name on the first level, Id and Badge on the second. Place: City and Active on
		' the first level, so their merges cover whole rows; its second level stays empty.
		band.LevelCount = 2
		Dim person As UltraGridGroup = band.Groups.Add("Person")
		For Each key As String In New String() {"Name", "Id", "Badge"}
			band.Columns(key).Group = person
		Next
		band.Columns("Id").Level = 1
		band.Columns("Badge").Level = 1
		Dim place As UltraGridGroup = band.Groups.Add("Place")
		band.Columns("City").Group = place
		band.Columns("Active").Group = place

		' Rows 4 to 7 share one City: row 5 and the City cell of row 6 are selected.
		grid.Rows(5).Selected = True
		grid.Rows(6).Cells(band.Columns("City")).Selected = True
		grid.DisplayLayout.ActiveCell = grid.Rows(6).Cells(band.Columns("City"))

		If args.Length = 2 AndAlso args(0) = "--screenshot" Then
			AddHandler form.Shown, Sub()
				Using bmp As New Bitmap(form.ClientSize.Width, form.ClientSize.Height), g As Graphics = Graphics.FromImage(bmp)
					DrawChildControls(form, g, Point.Empty)
					bmp.Save(args(1), Imaging.ImageFormat.Png)
				End Using
				form.Close()
			End Sub
		End If
		Application.Run(form)
	End Sub

	' Mono's DrawToBitmap draws a control without its child controls, so each is drawn in turn.
	Private Sub DrawChildControls(ByVal parent As Control, ByVal g As Graphics, ByVal origin As Point)
		For Each child As Control In parent.Controls
			Dim location As Point = origin + New Size(child.Location)
			Using bmp As New Bitmap(child.Width, child.Height)
				child.DrawToBitmap(bmp, New Rectangle(Point.Empty, child.Size))
				g.DrawImage(bmp, location)
			End Using
			DrawChildControls(child, g, location)
		Next
	End Sub
	#End Region 'Main

	#Region "Data"
	Private Function CreateTable() As DataTable
		Dim table As New DataTable
		table.Columns.Add("Id", GetType(Integer))
		table.Columns.Add("Name", GetType(String))
		table.Columns.Add("City", GetType(String))
		table.Columns.Add("Active", GetType(Boolean))
		table.Columns.Add("Badge", GetType(Object))

		Dim names() As String = {"Ann", "Ben", "Cleo", "Dan", "Eva", "Finn", "Gus", "Hana", "Ida", "Jon", "Kim", "Lou"}
		Dim cities() As String = {"Oslo", "Oslo", "Oslo", "Rome", "Lima", "Lima", "Lima", "Lima", "Kyiv", "Oslo", "Oslo", "Rome"}
		Dim active() As Boolean = {True, True, False, False, False, True, True, True, True, False, False, True}
		For i As Integer = 0 To names.Length - 1
			table.Rows.Add(i + 1, names(i), cities(i), active(i), If(i Mod 4 = 1, CreateBadge(), Nothing))
		Next
		Return table
	End Function

	' A small image drawn in code: a filled circle in a frame.
	Private Function CreateBadge() As Image
		Dim bmp As New Bitmap(14, 14)
		Using g As Graphics = Graphics.FromImage(bmp)
			g.Clear(Color.LightYellow)
			g.FillEllipse(Brushes.SteelBlue, 2, 2, 10, 10)
			g.DrawRectangle(Pens.DarkBlue, 0, 0, 13, 13)
		End Using
		Return bmp
	End Function
	#End Region 'Data
End Module
