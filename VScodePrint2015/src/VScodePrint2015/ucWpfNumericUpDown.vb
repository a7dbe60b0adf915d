' Wraps a Windows Forms NumericUpDown in a WPF user control, using a WindowsFormsHost that the
' constructor places in grdNumericUpDown. Value, Minimum, Maximum, DecimalPlaces and Increment
' pass straight through to the inner control, and each setter repaints it. The inner ValueChanged
' is re-raised as this control's ValueChanged, carrying the new decimal, so WPF code can listen
' without touching Windows Forms types.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell

Namespace VScodePrint2015
Public Class ucWpfNumericUpDown

#Region "Fields"

    Private m_NumericUpDown As NumericUpDown
    ''' <summary>
    ''' NewValue is read back through Value when the inner control fires, so it is the value the
    ''' control holds at that moment.
    ''' </summary>
    Public Event ValueChanged(ByVal NewValue As Decimal)

#End Region

#Region "Constructor"

    Public Sub New()

        InitializeComponent()

        Add_NumericUpDown()



    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' NumericUpDown throws ArgumentOutOfRangeException for a value outside Minimum to Maximum, so
    ''' set the range before the value.
    ''' </summary>
    Public Property Value As Decimal
        Get
            Return Me.m_NumericUpDown.Value
        End Get
        Set(ByVal value As Decimal)
            Me.m_NumericUpDown.Value = value
            Me.m_NumericUpDown.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Raising Minimum above Maximum makes NumericUpDown raise Maximum too and pull Value into the
    ''' new range, which can fire ValueChanged.
    ''' </summary>
    Public Property Minimum As Decimal
        Get
            Return Me.m_NumericUpDown.Minimum
        End Get
        Set(ByVal value As Decimal)
            Me.m_NumericUpDown.Minimum = value
            Me.m_NumericUpDown.Refresh()
        End Set
    End Property

    Public Property Maximum As Decimal
        Get
            Return Me.m_NumericUpDown.Maximum
        End Get
        Set(ByVal value As Decimal)
            Me.m_NumericUpDown.Maximum = value
            Me.m_NumericUpDown.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' DecimalPlaces only changes the display; Value keeps its full decimal precision.
    ''' </summary>
    Public Property DecimalPlaces As Integer
        Get
            Return Me.m_NumericUpDown.DecimalPlaces
        End Get
        Set(ByVal value As Integer)
            Me.m_NumericUpDown.DecimalPlaces = value
            Me.m_NumericUpDown.Refresh()
        End Set
    End Property

    Public Property Increment As Decimal
        Get
            Return Me.m_NumericUpDown.Increment
        End Get
        Set(ByVal value As Decimal)
            Me.m_NumericUpDown.Increment = value
            Me.m_NumericUpDown.Refresh()
        End Set
    End Property

#End Region

#Region "Private Methods"

    Private Sub Add_NumericUpDown()
        Dim host = New WindowsFormsHost()

        Me.m_NumericUpDown = New NumericUpDown()
        ' The handler is attached before hosting, so changes made by the user and by the Value
        ' setter are both forwarded.
        AddHandler Me.m_NumericUpDown.ValueChanged, AddressOf NumericUpDown_ValueChanged

        'Set the WindowsFormsHost.Child property to the 
        'control you want to host.
        host.Child = Me.m_NumericUpDown

        Me.grdNumericUpDown.Children.Add(host)

    End Sub

    ''' <summary>
    ''' The sender and EventArgs are dropped; subscribers receive only the current value.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ValueChanged(Me.Value)
    End Sub

#End Region

End Class
End Namespace
