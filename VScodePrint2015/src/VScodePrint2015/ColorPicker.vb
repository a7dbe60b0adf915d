Imports System.Drawing
Imports System.Windows.Forms

Namespace VScodePrint2015

  ''' <summary>
  ''' The Windows Forms colour picker that ucWpxColorPicker hosts: it shows its colour, and a click
  ''' opens the colour dialog. ColorChanged is raised whenever the colour changes, from the dialog or
  ''' from code; setting the colour it already has raises nothing.
  ''' </summary>
  Friend Class ColorPicker
    Inherits UserControl

    Private m_Color As Color = Color.Black

    Public Event ColorChanged As colorEventHandler

    Public Sub New()
      SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Public Property Color As Color
      Get
        Return m_Color
      End Get
      Set(value As Color)
        If value.ToArgb() = m_Color.ToArgb() Then Return
        m_Color = value
        Invalidate()
        RaiseEvent ColorChanged(Me, New ColorEventArgs(value))
      End Set
    End Property

    Protected Overrides Sub OnClick(e As EventArgs)
      MyBase.OnClick(e)
      Using dialog As New ColorDialog()
        dialog.Color = m_Color
        dialog.FullOpen = True
        If dialog.ShowDialog(Me) = DialogResult.OK Then Color = dialog.Color
      End Using
    End Sub

    ''' <summary>
    ''' The colour fills the control inside a 2-pixel margin, framed.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      Dim swatch As New Rectangle(2, 2, ClientSize.Width - 5, ClientSize.Height - 5)
      If swatch.Width <= 0 OrElse swatch.Height <= 0 Then Return
      Using brush As New SolidBrush(m_Color)
        e.Graphics.FillRectangle(brush, swatch)
      End Using
      e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, swatch)
    End Sub

  End Class

End Namespace
