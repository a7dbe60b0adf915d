Imports C1.C1Preview
Imports Xunit

Public Class S1RenderGridTests

  Private Shared Function NewGrid() As S1RenderGrid
    Return New S1RenderGrid(New S1RenderArea(New S1PrintDocument()))
  End Function

  Private Shared Function CellText(grid As S1RenderGrid, row As Integer, col As Integer) As String
    Return DirectCast(grid.Cells(row, col).RenderObject, RenderText).Text
  End Function

  <Fact>
  Public Sub BuildsATableFromSeparatorText()
    Dim grid = NewGrid()
    grid.ColumnFormats("<40|>20")
    grid.ColumnHeadings("Member|Lines")
    grid.FillCells("OnConnection|120" & vbLf & "OnDisconnection|18")

    Assert.Equal(3, grid.Rows.Count)
    Assert.Equal({"Member", "Lines", "OnConnection", "120", "OnDisconnection", "18"},
                 {CellText(grid, 0, 0), CellText(grid, 0, 1), CellText(grid, 1, 0), CellText(grid, 1, 1), CellText(grid, 2, 0), CellText(grid, 2, 1)})
    Assert.Equal(2, grid.CurrentRowIndex)
    Assert.Equal(2, grid.CurrentColumnIndex)
  End Sub

  <Fact>
  Public Sub ColumnFormatCodesSetAlignmentAndWidthInMillimetres()
    Dim grid = NewGrid()
    grid.ColumnFormats("<25", "^12.5mm", ">10", "=5", ":8", "~+6", "_7")

    Assert.Equal(1, grid.Rows.Count)
    Assert.Equal({AlignHorzEnum.Left, AlignHorzEnum.Center, AlignHorzEnum.Right, AlignHorzEnum.Justify, AlignHorzEnum.Center},
                 {grid(0).Style.TextAlignHorz, grid(1).Style.TextAlignHorz, grid(2).Style.TextAlignHorz, grid(3).Style.TextAlignHorz, grid(4).Style.TextAlignHorz})
    Assert.Equal({"25mm", "12.5mm", "10mm"}, {grid(0).Width.ToString(), grid(1).Width.ToString(), grid(2).Width.ToString()})
    Assert.Equal(90.0, grid(4).Style.TextAngle)
    Assert.False(grid(5).Style.WordWrap)
    Assert.Equal({AlignVertEnum.Top, AlignVertEnum.Center, AlignVertEnum.Bottom},
                 {grid(0).Style.TextAlignVert, grid(5).Style.TextAlignVert, grid(6).Style.TextAlignVert})
    Assert.Same(grid.HeaderStyle, grid.RowGroups(0, 1).Style.Parent)
  End Sub

  <Fact>
  Public Sub StarredHeadingIsTurnedAndOthersArePaddedOnTheirAlignedSide()
    Dim grid = NewGrid()
    grid.ColumnFormats("<20|>20|^20")
    grid.ColumnHeadings("*Count|Size|Kind")

    Dim turned = DirectCast(grid.Cells(0, 0).RenderObject, RenderText)
    Assert.Equal("Count", turned.Text)
    Assert.Equal(90.0, turned.Style.TextAngle)
    Assert.Equal(AlignVertEnum.Center, grid.Cells(0, 0).Style.TextAlignVert)
    Assert.Equal("0pt", turned.Style.Padding.Left.ToString())
    Assert.Equal("2pt", grid.Cells(0, 1).RenderObject.Style.Padding.Right.ToString())
    Assert.Equal("0pt", grid.Cells(0, 2).RenderObject.Style.Padding.Left.ToString())
    Assert.Equal(AlignVertEnum.Bottom, grid.Cells(0, 2).Style.TextAlignVert)
    Assert.Equal(1, grid.CurrentRowIndex)
  End Sub

  <Fact>
  Public Sub AppendCellTextAdvancesTheColumnAndPadsByAlignment()
    Dim grid = NewGrid()
    grid.ColumnFormats("<20|>20|^20")
    grid.ColumnHeadings("A|B|C")
    Dim last = grid.AppendCellText("x|y", "z")

    Assert.Equal("z", DirectCast(last, RenderText).Text)
    Assert.Equal(3, grid.CurrentColumnIndex)
    Assert.Equal("2pt", grid.Cells(1, 0).RenderObject.Style.Padding.Left.ToString())
    Assert.Equal("2pt", grid.Cells(1, 1).RenderObject.Style.Padding.Right.ToString())
    Assert.Equal("0pt", grid.Cells(1, 2).RenderObject.Style.Padding.Left.ToString())
    Assert.Equal(SplitBehaviorEnum.SplitIfLarge, grid.Rows(1).SplitBehavior)
    Assert.Same(grid.TextStyle, last.Style.Parent)
  End Sub

  <Fact>
  Public Sub InsertRowGoesBeforeTheLastRowAndMovesTheCursorBelowTheTable()
    Dim grid = NewGrid()
    grid.ColumnFormats("<20|<20")
    grid.ColumnHeadings("A|B")
    grid.FillCells("1|2" & vbLf & "total|3")
    grid.InsertRow()

    Assert.Equal(4, grid.Rows.Count)
    Assert.Equal("total", CellText(grid, 3, 0))
    Assert.Null(grid.Cells(2, 0).RenderObject)
    Assert.Equal(4, grid.CurrentRowIndex)
    Assert.Equal(0, grid.CurrentColumnIndex)
    grid.MoveToNextCell() : grid.MoveToNextCell() : grid.MoveToNextCell()
    Assert.Equal(2, grid.CurrentColumnIndex)
  End Sub

  <Fact>
  Public Sub AnotherColumnSeparatorSplitsFormatsAndCells()
    Dim grid = NewGrid()
    grid.ColumnSeparator = ";"c
    grid.ColumnFormats("<20", ">10")
    grid.FillCells("1;2")
    grid.AppendCellText("x", "y")

    Assert.Equal({"20mm", "10mm"}, {grid(0).Width.ToString(), grid(1).Width.ToString()})
    Assert.Equal({"1", "2", "y"}, {CellText(grid, 1, 0), CellText(grid, 1, 1), CellText(grid, 1, 3)})
  End Sub
End Class
