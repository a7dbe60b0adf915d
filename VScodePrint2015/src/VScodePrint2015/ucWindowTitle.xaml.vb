Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation

Namespace VScodePrint2015
''' <summary>
''' Code-behind for ucWindowTitle.xaml, showing the year, product name and version.
''' </summary>
Public Class AboutPanel

#Region "Constructor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' lblVersion is empty in the XAML and shows nothing until this is set.
    ''' </summary>
    Public Property Version As String
        Get
            Return CStr(Me.lblVersion.Content)
        End Get
        Set(value As String)
            Me.lblVersion.Content = value
        End Set
    End Property

    ''' <summary>
    ''' ProductDetails holds every label, so this shows or hides the whole panel.
    ''' </summary>
    Public Property ProductDetailsVisibility As Visibility
        Get
            Return Me.ProductDetails.Visibility
        End Get
        Set(value As Visibility)
            Me.ProductDetails.Visibility = value
        End Set
    End Property

#End Region

End Class
End Namespace
