' Builds a C1 preview table from delimited strings. ColumnFormats turns short per-column codes
' into alignment and widths and inserts a header row at index 0. ColumnHeadings fills that row and
' moves the cursor to row 1, after which FillCells or the Append methods write body cells. A
' shared row/column cursor (mCurrentRow, mCurrentColumn) ties the Cell*, Append* and Current*
' members together: Append methods advance the column after each write, while the Cell* setters
' only read the row. Every ParamArray overload joins its arguments with the cell separator and
' passes the result to its string overload, so an argument that itself holds the separator becomes
' several cells.
Imports C1.C1Report
Imports C1.C1Preview
Imports System.Drawing
Imports C1.Util
Imports BelveNex.Outlines


Public Class S1RenderGrid
  Inherits RenderTable

  Private mText As String = ""

  ''' <summary>
  ''' Splits one string into cells. The canvas constructor sets it to "|", and ColumnSeparator can
  ''' change it.
  ''' </summary>
  Private CellSeparator As Char

  Private mCurrentColumn As Integer
  Private mCurrentRow As Integer

  Private mCellStyle As Style
  Private mBackColor As Color

  Private mHeaderStyle As Style

  Private mOutputCanvas As S1RenderArea

  Private mRowSeparator As Char

  Private mTextStyle As Style

  ''' <summary>
  ''' Leaves both separators at the Char default and both styles Nothing; the canvas overload is the
  ''' one that sets them.
  ''' </summary>
  Sub New()
  End Sub


  Sub New(outputCanvas As S1RenderArea)
    mOutputCanvas = outputCanvas
    mRowSeparator = vbLf
    CellSeparator = "|"c
    mCurrentColumn = 0
    mCurrentRow = 0

    ' Both styles are new children of the document's root style, so they inherit its settings
    ' while changes made through HeaderStyle or TextStyle stay with this grid.
    mHeaderStyle = mOutputCanvas.S1PrintDocument.Style.Children.Add()
    mTextStyle = mOutputCanvas.S1PrintDocument.Style.Children.Add()
  End Sub


  ''' <summary>
  ''' Writes into the cursor cell without moving the cursor, so a second call overwrites the same
  ''' cell.
  ''' </summary>
  Public Overloads Function CellText(Text As String) As RenderObject
    Dim x As New C1.C1Preview.RenderText(Text)
    Cells(mCurrentRow, mCurrentColumn).RenderObject = x
    Return x
  End Function

  ''' <summary>
  ''' Takes the row from the cursor but the column from the caller; the cursor is left unchanged.
  ''' </summary>
  Public Overloads Function CellText(col As Integer, Text As String) As RenderObject
    Dim x As New C1.C1Preview.RenderText(Text)
    Cells(mCurrentRow, col).RenderObject = x
    Return x
  End Function

  Public Overloads Function AppendCellText(ParamArray Texts() As String) As RenderObject
    Dim TextString As String = ""
    For Each _s In Texts
      If TextString = "" Then
        TextString = _s
      Else
        TextString = TextString & CellSeparator & _s
      End If
    Next
    ' AppendCellText("a", "b|c") joins to "a|b|c" and so fills three cells; the last RenderText
    ' created is returned, or Nothing when the split yields no cells.
    Dim Cells() As String = TextString.Split(CellSeparator)
    Dim i As Integer
    Dim x As C1.C1Preview.RenderText = Nothing
    For i = 0 To Cells.Length - 1
      x = New C1.C1Preview.RenderText(Cells(i), TextStyle)
      ' Adds 2pt padding on the aligned side so left- or right-aligned text does not touch the
      ' cell edge; centred and justified cells get none.
      If Me.Cells(CurrentRowIndex, CurrentColumnIndex).Style.TextAlignHorz = AlignHorzEnum.Left Then
        x.Style.Padding.Left = "2pt"
      ElseIf Me.Cells(CurrentRowIndex, CurrentColumnIndex).Style.TextAlignHorz = AlignHorzEnum.Right Then
        x.Style.Padding.Right = "2pt"
      End If
      Me.Cells(CurrentRowIndex, CurrentColumnIndex).RenderObject = x
      ' Lets a tall row break across pages instead of being moved whole.
      Me.Rows(CurrentRowIndex).SplitBehavior = SplitBehaviorEnum.SplitIfLarge
      CurrentColumnIndex = CurrentColumnIndex + 1
    Next
    Return x
  End Function


  Public Sub AppendCellObject(ro As RenderObject)
    ' Places a ready-made object at the cursor and advances one column, matching the Append text
    ' path.
    Me.Cells(CurrentRowIndex, CurrentColumnIndex).RenderObject = ro
    CurrentColumnIndex = CurrentColumnIndex + 1
  End Sub

  Public Sub CellBackColor(Column As Integer, clr As Color)
    Cells(mCurrentRow, Column).CellStyle.BackColor = clr
  End Sub

  Public Sub CellSpan(Column As Integer, SpanCount As Integer)
    Cells(mCurrentRow, Column).SpanCols = SpanCount
  End Sub

  Public Sub CellTextAlignHorz(Column As Integer, Alignment As AlignHorzEnum)
    Cells(mCurrentRow, Column).CellStyle.TextAlignHorz = Alignment
  End Sub

  Public Sub CellWordWrap(Column As Integer, WordWrap As Boolean)
    Cells(mCurrentRow, Column).CellStyle.WordWrap = WordWrap
  End Sub


  Public Overloads Sub ColumnFormats(ParamArray args() As String)
    Dim ColumnFormat As String = ""
    For Each _s In args
      If ColumnFormat = "" Then
        ColumnFormat = _s
      Else
        ColumnFormat = ColumnFormat & CellSeparator & _s
      End If
    Next
    Me.ColumnFormats(ColumnFormat)
  End Sub

  Public Overloads Sub ColumnFormats(ColumnFormat As String)
    Dim i As Integer

    Dim blnNoBorder As Boolean = False
    Dim swidth As String
    Dim c As Char

    Dim formats() As String = ColumnFormat.Split(CellSeparator)
    swidth = ""

    ' Inserting at index 0 pushes any existing rows down, so this must run before ColumnHeadings,
    ' which writes into row 0.
    Me.Rows.Insert(0, 1)
    Me.RowGroups(0, 1).Style.Parent = Me.HeaderStyle
    Me.RowGroups(0, 1).Style.AmbientParent = Me.HeaderStyle
    Dim _s As String
    For i = 0 To formats.Length - 1
      _s = formats(i)

      Dim columnStyle As Style = Me.Cols(i).Style

      swidth = ""
      columnStyle.TextAlignVert = AlignVertEnum.Top
      ' Each code character sets alignment and anything else is collected as width. For example
      ' "^+25" centres horizontally and vertically with width "25mm", and ":12" centres, turns
      ' text 90 degrees, and gives "12mm".
      For Each c In _s
        Select Case c
          Case "<"c
            columnStyle.TextAlignHorz = AlignHorzEnum.Left
          Case "^"c
            columnStyle.TextAlignHorz = AlignHorzEnum.Center
          Case ">"c
            columnStyle.TextAlignHorz = AlignHorzEnum.Right
          Case "="c
            columnStyle.TextAlignHorz = AlignHorzEnum.Justify
          Case "+"c
            columnStyle.TextAlignVert = AlignVertEnum.Center
          Case "_"c
            columnStyle.TextAlignVert = AlignVertEnum.Bottom
          Case ":"c
            columnStyle.TextAlignHorz = AlignHorzEnum.Center
            columnStyle.TextAngle = 90
          Case "~"c
            columnStyle.WordWrap = False
          Case "!"c
            blnNoBorder = True
          Case Else
            swidth = swidth & c
        End Select
      Next
      ' A bare number is taken as millimetres, while a value already ending in "mm" is kept as
      ' written.
      If Not swidth.EndsWith("mm") Then swidth = swidth & "mm"
      Me.Cols(i).Width = swidth

    Next i

  End Sub


  Public Overloads Sub ColumnHeadings(ParamArray args() As String)
    Dim Headings As String = ""
    For Each _s In args
      If Headings = "" Then
        Headings = _s
      Else
        Headings = Headings & CellSeparator & _s
      End If
    Next
    Me.ColumnHeadings(Headings)
  End Sub

  Public Overloads Sub ColumnHeadings(Headings As String)
    Dim rotated As Boolean = False
    Dim _s As String = ""
    Me.RowSizingMode = C1.C1Preview.TableSizingModeEnum.DefinedByContent
    Dim headingTexts() As String = Headings.Split(CellSeparator)

    Dim i As Integer
    For i = 0 To headingTexts.Length - 1
      _s = headingTexts(i)
      rotated = False
      ' A leading "*" marks a rotated heading; the star is stripped before the text is shown.
      If _s.StartsWith("*") Then
        _s = Mid(_s, 2)
        rotated = True
      End If
      Dim rt As New C1.C1Preview.RenderText(_s, HeaderStyle)
      Me.Cells(0, i).Style.TextAlignVert = AlignVertEnum.Bottom

      If rotated Then
        rt.Style.TextAngle = 90
        ' Rotated text is placed at the left and centred vertically, and it skips the padding
        ' given to straight headings.
        Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Left
        Me.Cells(0, i).Style.TextAlignVert = AlignVertEnum.Center
      ElseIf Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Left Then
        rt.Style.Padding.Left = "2pt"
      ElseIf Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Right Then
        rt.Style.Padding.Right = "2pt"
      End If
      Me.Cells(0, i).RenderObject = rt
    Next
    ' Puts the cursor on the first row after the header so later writes land in the body.
    mCurrentRow = 1

  End Sub

  Public Overloads Sub FillCells(ParamArray args() As String)
    Dim Data As String = ""
    For Each _s In args
      If Data = "" Then
        Data = _s
      Else
        Data = Data & CellSeparator & _s
      End If
    Next
    Me.FillCells(Data)
  End Sub


  Public Overloads Sub FillCells(Data As String)

    Dim arows() As String
    arows = Data.Split(mRowSeparator)

    Dim _s() As String
    Dim i As Integer
    Dim j As Integer
    ' New rows start after all existing rows. For example, Data "a|b" & vbLf & "c|d" with 3 rows
    ' already present fills rows 3 and 4.
    Dim prevcount As Integer = Me.Rows.Count
    Dim rt As C1.C1Preview.RenderText
    For i = prevcount To prevcount + arows.Length - 1
      _s = arows(i - prevcount).Split(CellSeparator)
      For j = 0 To _s.Length - 1
        rt = New C1.C1Preview.RenderText(_s(j), TextStyle)
        If Me.Cells(i, j).Style.TextAlignHorz = AlignHorzEnum.Left Then
          rt.Style.Padding.Left = "2pt"
        ElseIf Me.Cells(i, j).Style.TextAlignHorz = AlignHorzEnum.Right Then
          rt.Style.Padding.Right = "2pt"
        End If
        Me.Cells(i, j).RenderObject = rt
      Next
      ' After the inner loop j equals the cell count, so the cursor ends one column past the last
      ' filled cell of the last row; in the example it becomes row 4, column 2.
      CurrentColumnIndex = j
      CurrentRowIndex = i
    Next

  End Sub

  Public Sub InsertRow()
    Dim row As Integer
    ' Inserts the blank row before the current last row, then sets the cursor row to Rows.Count
    ' and column to 0.
    row = Me.Rows.Count - 1
    Me.Rows.Insert(row, 1)
    Me.Rows(row).SplitBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfLarge
    mCurrentRow = Me.Rows.Count
    mCurrentColumn = 0
  End Sub

  Public Sub MoveToNextCell()
    ' Stops at Cols.Count, which is one past the last column index.
    If mCurrentColumn < Me.Cols.Count Then
      mCurrentColumn = mCurrentColumn + 1
    End If
  End Sub

  Default ReadOnly Property Column(index As Integer) As C1.C1Preview.TableCol
    Get
      Return Me.Cols(index)
    End Get
  End Property

  Public Property ColumnSeparator As Char
    Get
      Return CellSeparator
    End Get
    Set(ByVal Value As Char)
      CellSeparator = Value
    End Set
  End Property

  ReadOnly Property CurrentCell As C1.C1Preview.TableCell
    Get
      Return Me.Cells(mCurrentRow, mCurrentColumn)
    End Get
  End Property

  ReadOnly Property CurrentCellStyle As C1.C1Preview.Style
    Get
      ' Looks one column back because the Append methods advance after writing, so this gives the
      ' style of the cell written last.
      Return Me.Cells(CurrentRowIndex, CurrentColumnIndex - 1).Style
    End Get
  End Property

  Public Property CurrentColumnIndex As Integer
    Get
      Return mCurrentColumn
    End Get
    Set(value As Integer)
      mCurrentColumn = value
    End Set
  End Property

  ReadOnly Property CurrentRow As C1.C1Preview.TableRow
    Get
      Return Me.Rows(mCurrentRow)
    End Get
  End Property

  Public Property CurrentRowIndex As Integer
    Get
      Return mCurrentRow
    End Get
    Set(value As Integer)
      mCurrentRow = value
    End Set
  End Property

  Property RowSeparator As Char
    Get
      Return mRowSeparator
    End Get
    Set(ByVal Value As Char)
      mRowSeparator = Value
    End Set
  End Property

  ReadOnly Property CellCount As Integer
    Get
      ' Returns the column count, meaning cells per row, not the total number of cells.
      Return Me.Cols.Count
    End Get
  End Property

  Public Property HeaderStyle As Style
    Get
      Return mHeaderStyle
    End Get
    Set(value As Style)
      mHeaderStyle = value
    End Set
  End Property

  Public Property TextStyle As Style
    Get
      Return mTextStyle
    End Get
    Set(value As Style)
      mTextStyle = value
    End Set
  End Property
End Class
