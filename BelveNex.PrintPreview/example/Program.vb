Imports System.IO
Imports BelveNex.PrintPreview

''' <summary>
''' Builds a S1RenderGrid from separator text and prints the cells it holds. The first line of the
''' input gives the column formats, the second the headings, the rest the data rows.
''' </summary>
Module Program
  Function Main(args() As String) As Integer
    Dim fileName As String = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.txt"))
    Dim lines() As String = File.ReadAllLines(fileName)
    Dim grid As New S1RenderGrid(New S1RenderArea(New S1PrintDocument()))
    grid.ColumnFormats(lines(0))
    grid.ColumnHeadings(lines(1))
    grid.FillCells(String.Join(vbLf, lines, 2, lines.Length - 2))
    For row As Integer = 0 To grid.Rows.Count - 1
      For col As Integer = 0 To grid.Cols.Count - 1
        Dim text = TryCast(grid.Cells(row, col).RenderObject, C1.C1Preview.RenderText)
        Console.WriteLine("{0},{1} {2,-7} {3,-6} {4}", row, col, grid.Cols(col).Style.TextAlignHorz,
                          grid.Cols(col).Width, If(text Is Nothing, "", text.Text))
      Next
    Next
    Return 0
  End Function
End Module
