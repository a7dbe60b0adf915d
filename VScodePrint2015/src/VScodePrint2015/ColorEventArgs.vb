' Event data that carries one Color, fixed at construction and exposed read-only through the color
' property.
Imports System
Imports System.Drawing

Namespace VScodePrint2015
Public Class ColorEventArgs
    Inherits EventArgs
    Private m_Color As Color

    Public Sub New(ByVal newcolor As Color)

        m_Color = newcolor
    End Sub
    Public ReadOnly Property color As Color
        Get
            Return m_Color
        End Get
    End Property
End Class
End Namespace
