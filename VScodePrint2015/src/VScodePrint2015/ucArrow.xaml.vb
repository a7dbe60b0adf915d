' Code-behind for an arrow user control that exposes Angle and Points as WPF dependency
' properties, so XAML can set or bind them.
Imports System.Windows

Namespace VScodePrint2015
Public Class ucArrow

#Region "Fields"

    ''' <summary>
    ''' Nine x,y pairs separated by spaces. It must stay declared above PointsProperty, because
    ''' shared fields initialize in textual order and the registration reads it once as the default.
    ''' </summary>
    Public Shared ArrowPoints As String = "18,200 0,200 0,200 18,200 75,200 75,150 100,200 75,250 75,200"

#End Region

#Region "DependencyProperties"

    ''' <summary>
    ''' Registered without metadata, so Angle defaults to 0 until it is set.
    ''' </summary>
    Public Shared ReadOnly AngleProperty As DependencyProperty = DependencyProperty.Register("Angle", GetType(Integer), GetType(ucArrow))

    ''' <summary>
    ''' Later changes to ArrowPoints do not alter this default, since the string was captured at
    ''' registration.
    ''' </summary>
    Public Shared ReadOnly PointsProperty As DependencyProperty = DependencyProperty.Register("Points", GetType(String), GetType(ucArrow), New PropertyMetadata(ucArrow.ArrowPoints))

#End Region

#Region "Properties"

    Public Property Angle As Integer
        Get
            Return CInt(GetValue(AngleProperty))
        End Get
        Set(value As Integer)
            Me.SetValue(AngleProperty, value)
        End Set
    End Property

    Public Property Points As String
        Get
            Return CStr(GetValue(PointsProperty))
        End Get
        Set(value As String)
            Me.SetValue(PointsProperty, value)
        End Set
    End Property

#End Region

End Class
End Namespace
