Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports C1.Win.C1Preview

''' <summary>
''' Preview control for S1 documents: a C1PreviewPane filling the control, plus the settings the
''' add-in keeps with it.
''' </summary>
Public Class S1PrintPreviewControl
  Inherits UserControl

  Private ReadOnly mPreviewPane As C1PreviewPane
  Private mDocument As Object

  ''' <summary>
  ''' Raised when a document has been assigned through Document.
  ''' </summary>
  Public Event PreviewReady()

  Sub New()
    mPreviewPane = New C1PreviewPane()
    mPreviewPane.Dock = DockStyle.Fill
    Controls.Add(mPreviewPane)
  End Sub

  Public Property AllowPrint As Boolean = True

  Public Property AllowSave As Boolean = True

  Public Property AvailablePreviewActions As C1PreviewActionFlags

  Public Property ColorMode As Boolean

  ''' <summary>
  ''' The document is handed to the preview pane, which shows it. A S1PrintDocument set here
  ''' becomes the PrintDocument and PreviewReady is raised; Nothing detaches the PrintDocument.
  ''' </summary>
  Public Property Document As Object
    Get
      Return mDocument
    End Get
    Set(value As Object)
      mDocument = value
      mPreviewPane.Document = value
      If TypeOf value Is S1PrintDocument Then
        PrintDocument = CType(value, S1PrintDocument)
        RaiseEvent PreviewReady()
      ElseIf value Is Nothing Then
        PrintDocument = Nothing
      End If
    End Set
  End Property

  Public Property ExportDirectory As String

  Public Property ExportFileName As String

  Public Property Landscape As Boolean

  Public Property NavigationPanel As Boolean

  Public Property PaperKind As PaperKind

  Public Property PreviewOutlineTabWidth As Integer

  Public ReadOnly Property PreviewPane As C1PreviewPane
    Get
      Return mPreviewPane
    End Get
  End Property

  Public Property PrintDocument As S1PrintDocument

  Public Property S1MultiDocument As S1MultiDocument

  Public Property ShowNavigationPanel As Boolean

  Public Property ShowPrintableArea As Boolean

  Public Property ShowToolBars As Boolean = True

  Public Property ZoomFactor As Double
    Get
      Return mPreviewPane.ZoomFactor
    End Get
    Set(value As Double)
      mPreviewPane.ZoomFactor = value
    End Set
  End Property

  Public Property ZoomMode As ZoomModeEnum
    Get
      Return mPreviewPane.ZoomMode
    End Get
    Set(value As ZoomModeEnum)
      mPreviewPane.ZoomMode = value
    End Set
  End Property

  ''' <summary>
  ''' Prints the PrintDocument; does nothing without one. There is no print dialog, so showDialog
  ''' is not used.
  ''' </summary>
  Public Sub Print(showDialog As Boolean)
    If PrintDocument Is Nothing Then Return
    PrintDocument.Print()
  End Sub

  ''' <summary>
  ''' Saves the PrintDocument to fileName. An empty fileName means ExportDirectory\ExportFileName;
  ''' if that is not set either, the name is asked for. Without a document or a name nothing is
  ''' saved.
  ''' </summary>
  Public Sub Save(fileName As String)
    If PrintDocument Is Nothing Then Return
    If String.IsNullOrEmpty(fileName) Then
      If String.IsNullOrEmpty(ExportFileName) Then
        Using dialog As New SaveFileDialog()
          If dialog.ShowDialog() <> DialogResult.OK Then Return
          fileName = dialog.FileName
        End Using
      Else
        fileName = Path.Combine(If(ExportDirectory, ""), ExportFileName)
      End If
    End If
    PrintDocument.Save(fileName)
  End Sub
End Class
