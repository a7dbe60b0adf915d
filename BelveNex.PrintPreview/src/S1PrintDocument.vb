Imports C1.C1Preview

''' <summary>
''' The document that the S1 render objects are added to; its root style is the parent of their styles.
''' </summary>
Public Class S1PrintDocument
  Inherits C1PrintDocument

  ''' <summary>
  ''' Printed on both sides of the paper.
  ''' </summary>
  Public Property Duplex As Boolean

  ''' <summary>
  ''' Each page is shrunk to fit the paper.
  ''' </summary>
  Public Property FitToPage As Boolean

  ''' <summary>
  ''' The texts at the left, centre and right of every page's top.
  ''' </summary>
  Public Sub SetPageHeader(left As String, center As String, right As String)
    PageLayout.PageHeader = ThreeColumns(left, center, right)
  End Sub

  Public Sub SetPageFooter(left As String, center As String, right As String)
    PageLayout.PageFooter = ThreeColumns(left, center, right)
  End Sub

  ''' <summary>
  ''' Prints on the default printer: on both sides of the paper with Duplex, each page fitted to the
  ''' paper's printable area with FitToPage.
  ''' </summary>
  Public Overloads Sub Print()
    Dim settings As New System.Drawing.Printing.PrinterSettings()
    If Duplex Then settings.Duplex = System.Drawing.Printing.Duplex.Vertical
    Dim manager As New C1PrintManager()
    manager.Document = Me
    If FitToPage Then manager.PrintOptions.PageScaling = PageScalingEnum.FitToPrintableArea
    manager.Print(settings)
  End Sub

  Public Sub SetPage(landscape As Boolean, paper As System.Drawing.Printing.PaperKind, left As Unit, top As Unit, right As Unit, bottom As Unit)
    With PageLayout.PageSettings
      .Landscape = landscape
      .PaperKind = paper
      .LeftMargin = left
      .TopMargin = top
      .RightMargin = right
      .BottomMargin = bottom
    End With
  End Sub

  Private Shared Function ThreeColumns(left As String, center As String, right As String) As RenderTable
    Dim table As New RenderTable()
    Dim texts() As String = {left, center, right}
    Dim aligns() As AlignHorzEnum = {AlignHorzEnum.Left, AlignHorzEnum.Center, AlignHorzEnum.Right}
    For i As Integer = 0 To 2
      table.Cells(0, i).RenderObject = New RenderText(texts(i))
      table.Cols(i).Style.TextAlignHorz = aligns(i)
    Next
    Return table
  End Function
End Class
