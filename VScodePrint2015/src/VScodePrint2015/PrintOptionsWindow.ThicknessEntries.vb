' Seeds the print options preview and defines small holders that pair a thickness string with a
' colour brush, kept in a list-backed collection.
Imports MyCustomControls

Imports C1.C1Report

Imports Window = System.Windows.Window

Namespace VScodePrint2015
Partial Class PrintOptionsWindow

    ''' <summary>
    ''' Refreshes the preview once, passing False as the first argument.
    ''' </summary>
    Private Sub InitializeState()
        ' The preview style is ContextStyle 3, C++.
        Me.RefreshPreview(False, Global.Support.ParseContext.ContextStyle.CPlusPlus)
    End Sub

    Public Class LineThicknessCollection
        Public Property Source As List(Of ColorEntry)
        ''' <summary>
        ''' Starts Source as an empty list, so entries can be added immediately.
        ''' </summary>
        Public Sub New()
            Me.Source = New List(Of ColorEntry)
        End Sub
    End Class

    Partial Public Structure ColorEntry
        Public Property Thickness As String
        Private _brush As System.Windows.Media.SolidColorBrush
        ''' <summary>
        ''' Keeps the thickness text exactly as given, without parsing it.
        ''' </summary>
        Public Sub New(ByVal Thickness As String, ByVal Color As System.Windows.Media.SolidColorBrush)
            Me.Thickness = Thickness
            Me.Color = Color
        End Sub
    End Structure


End Class
End Namespace
