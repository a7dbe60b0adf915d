' Hosts a Windows Forms S1PrintPreviewControl inside a WPF user control through a WindowsFormsHost
' placed in grdPrintPreviewControl. The preview is built in the constructor with its toolbars
' hidden, and a read-only property exposes it to callers.
Imports VScodePrint2015

Imports BelveNex.PrintPreview
Imports System.Windows.Forms.Integration

Namespace VScodePrint2015
Public Class ucPrintPreviewControl

#Region "Fields"

    Private WithEvents m_PrintPreviewControl As S1PrintPreviewControl

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The preview can only be added after InitializeComponent, because that call creates
    ''' grdPrintPreviewControl.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Add_S1PrintPreviewControl()

    End Sub

#End Region

#Region "Private Methods"

    Private Sub Add_S1PrintPreviewControl()

        Dim host = New WindowsFormsHost()

        Me.m_PrintPreviewControl = New S1PrintPreviewControl()

        host.Child = Me.m_PrintPreviewControl

        ' Hiding the built-in toolbars leaves any navigation or zoom controls to the surrounding
        ' WPF UI.
        Me.m_PrintPreviewControl.ShowToolBars = False

        Me.grdPrintPreviewControl.Children.Add(host)

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property S1PrintPreviewControl As S1PrintPreviewControl
        Get
            Return Me.m_PrintPreviewControl
        End Get
    End Property


#End Region

End Class
End Namespace
