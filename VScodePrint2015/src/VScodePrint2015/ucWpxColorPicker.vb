' Embeds a Windows Forms ColorPicker in a WPF user control, using a WindowsFormsHost that the
' constructor adds to grdColorPicker once InitializeComponent has created it. The picker's
' ColorChanged is re-raised with the color from its event arguments. The Color property reads and
' writes the picker directly, so callers work in System.Drawing colors, not WPF ones.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports Microsoft.VisualStudio.Shell

Namespace VScodePrint2015
Public Class ucWpxColorPicker

#Region "Fields"

    Private m_ColorPicker As ColorPicker
    Public Event ColorChanged(c As Drawing.Color)

#End Region

#Region "Constructor"

    Public Sub New()

        InitializeComponent()

        Add_ColorPicker()

    End Sub

#End Region

#Region "Private Methods"

    Private Sub Add_ColorPicker()
        Dim host = New WindowsFormsHost()

        Me.m_ColorPicker = New ColorPicker()
        AddHandler Me.m_ColorPicker.ColorChanged, AddressOf ColorPicker_ColorChanged

        host.Child = Me.m_ColorPicker

        Me.grdColorPicker.Children.Add(host)

    End Sub

    ''' <summary>
    ''' The color is taken from the event arguments and passed on unchanged.
    ''' </summary>
    Private Sub ColorPicker_ColorChanged(sender As Object, e As ColorEventArgs)

        RaiseEvent ColorChanged(e.color)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' A System.Drawing.Color, which must be converted before use as a WPF brush or color.
    ''' </summary>
    Public Property Color As Drawing.Color
        Get
            Return Me.m_ColorPicker.Color
        End Get
        Set(ByVal value As Drawing.Color)
            Me.m_ColorPicker.Color = value
        End Set
    End Property

#End Region

End Class
End Namespace
