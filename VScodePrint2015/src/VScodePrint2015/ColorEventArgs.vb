Imports System
Imports System.Drawing

Namespace VScodePrint2015
''' <summary>
''' Carries one color with an event; read-only after construction.
''' </summary>
Public Class ColorEventArgs
    Inherits EventArgs
    Private vm As Color

    Public Sub New(ByVal newcolor As Color)

        vm = newcolor
    End Sub
    Public ReadOnly Property color As Color
        Get
            Return vm
        End Get
    End Property
End Class
End Namespace
