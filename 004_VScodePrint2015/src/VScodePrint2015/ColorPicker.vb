Imports System.Drawing
Imports System.Windows.Forms

Namespace VScodePrint2015

  ''' <summary>
  ''' The Windows Forms colour picker that ucWpxColorPicker hosts: a swatch of the colour, and a
  ''' click (or Space / Enter) opens the colour dialog. ColorChanged is raised whenever the colour
  ''' changes, from the dialog or from code, as NumericUpDown raises ValueChanged; setting the same
  ''' colour again raises nothing.
  ''' </summary>
  Friend Class ColorPicker
    Inherits UserControl

    Private m_Color As Color = Color.Black

    Public Event ColorChanged As colorEventHandler

    Public Sub New()
      MyBase.New()
      SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
               ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
      TabStop = True
      Cursor = Cursors.Hand
      MinimumSize = New Size(16, 12)
      Size = New Size(150, 25)
    End Sub

    ''' <summary>
    ''' The colour shown. Colours are compared by their ARGB value, so a named colour and the same
    ''' unnamed colour count as no change.
    ''' </summary>
    Public Property Color As Color
      Get
        Return m_Color
      End Get
      Set(value As Color)
        Dim changed As Boolean = value.ToArgb() <> m_Color.ToArgb() OrElse value.IsEmpty <> m_Color.IsEmpty
        m_Color = value
        Invalidate()
        If changed Then OnColorChanged(New ColorEventArgs(value))
      End Set
    End Property

    Protected Overridable Sub OnColorChanged(e As ColorEventArgs)
      RaiseEvent ColorChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Opens the colour dialog on the current colour; OK takes the chosen colour, Cancel keeps the
    ''' old one. Returns whether the user chose OK.
    ''' </summary>
    Public Function ChooseColor() As Boolean
      Using dialog As New ColorDialog()
        dialog.Color = m_Color
        dialog.AnyColor = True
        dialog.FullOpen = True
        If dialog.ShowDialog(Me) <> DialogResult.OK Then Return False
        Color = dialog.Color
        Return True
      End Using
    End Function

    Protected Overrides Sub OnClick(e As EventArgs)
      MyBase.OnClick(e)
      Focus()
      ChooseColor()
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then
        e.Handled = True
        ChooseColor()
      End If
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
      If keyData = Keys.Enter OrElse keyData = Keys.Space Then Return True
      Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
      MyBase.OnEnabledChanged(e)
      Invalidate()
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
      MyBase.OnGotFocus(e)
      Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
      MyBase.OnLostFocus(e)
      Invalidate()
    End Sub

    ''' <summary>
    ''' The swatch fills the control inside a 2-pixel margin and a one-pixel frame; a disabled
    ''' picker shows its colour faded toward the control colour.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      Dim g As Graphics = e.Graphics
      g.Clear(BackColor)
      Dim swatch As New Rectangle(2, 2, ClientSize.Width - 5, ClientSize.Height - 5)
      If swatch.Width <= 0 OrElse swatch.Height <= 0 Then Return

      Dim fill As Color = If(m_Color.IsEmpty, BackColor, m_Color)
      If Not Enabled Then fill = Blend(fill, SystemColors.Control)
      Using brush As New SolidBrush(fill)
        g.FillRectangle(brush, swatch)
      End Using
      Using pen As New Pen(If(Enabled, SystemColors.ControlDarkDark, SystemColors.GrayText))
        g.DrawRectangle(pen, swatch)
      End Using
      If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(g, ClientRectangle)
    End Sub

    Private Shared Function Blend(c As Color, toward As Color) As Color
      Return Color.FromArgb((CInt(c.R) + toward.R) \ 2, (CInt(c.G) + toward.G) \ 2, (CInt(c.B) + toward.B) \ 2)
    End Function

  End Class

End Namespace
