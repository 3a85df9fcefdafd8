' Stand-in for the RadarSoft OLAP components (no registry serves them): the pivot grid, which lists
' the shown numbers in a table, and the chart, which draws them as bars. Written from
' TeamTimeSheetOLAP's calls alone.
Namespace RadarSoft.WinForms.Grid

    Public Class TOLAPGrid
        Inherits TOLAPControl

        Private ReadOnly dgvCells As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False}

        Public Sub New()
            Controls.Add(dgvCells)
            dgvCells.BringToFront()
        End Sub

        Protected Overrides Sub ShowCells()
            dgvCells.DataSource = Cells
        End Sub
    End Class

End Namespace

Namespace RadarSoft.WinForms.GridChart

    Public Class TOLAPChart
        Inherits TOLAPControl

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Protected Overrides Sub ShowCells()
            Invalidate()
        End Sub

        ''' <summary>A group of bars a row of Cells, a bar a value column, captioned with its column.</summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim captionCount As Integer = AxesLayout.RowAxis.Count
            Dim valueCount As Integer = Cells.Columns.Count - captionCount
            If Cells.Rows.Count = 0 OrElse valueCount <= 0 Then Exit Sub
            Dim area As Rectangle = Rectangle.FromLTRB(If(ShowToolbox, CubeStructureTree.Parent.Right, 0) + 10, 10, ClientSize.Width - 10, ClientSize.Height - 40)
            Dim maximum As Double = 0
            For Each r As DataRow In Cells.Rows
                For c As Integer = captionCount To Cells.Columns.Count - 1
                    maximum = Math.Max(maximum, Number(r(c)))
                Next
            Next
            Dim groupWidth As Single = CSng(area.Width / Cells.Rows.Count)
            Dim barWidth As Single = groupWidth / (valueCount + 1)
            For i As Integer = 0 To Cells.Rows.Count - 1
                Dim r As DataRow = Cells.Rows(i)
                Dim x As Single = area.Left + i * groupWidth
                e.Graphics.DrawString(String.Join(" / ", Array.ConvertAll(r.ItemArray, Function(v) CStr(v)), 0, captionCount), Font, Brushes.Black, x, area.Bottom + 22)
                For c As Integer = 0 To valueCount - 1
                    Dim value As Double = Number(r(captionCount + c))
                    Dim height As Single = If(maximum > 0, CSng(value / maximum * (area.Height - 20)), 0)
                    Dim bar As New RectangleF(x + c * barWidth + barWidth / 2, area.Bottom - height, barWidth * 0.9F, height)
                    e.Graphics.FillRectangle(Brushes.SteelBlue, bar)
                    e.Graphics.DrawString(CStr(r(captionCount + c)), Font, Brushes.Black, bar.Left, bar.Top - 14)
                    e.Graphics.DrawString(Cells.Columns(captionCount + c).ColumnName, Font, Brushes.Black, bar.Left, area.Bottom + 4)
                Next
            Next
        End Sub

        Private Shared Function Number(ByVal cell As Object) As Double
            Dim result As Double
            Double.TryParse(CStr(cell), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, result)
            Return result
        End Function
    End Class

End Namespace
