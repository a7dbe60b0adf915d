Option Strict Off
Imports System.Windows.Forms
Imports System.Drawing

Namespace VScodePrint2015
    Public Class frmDPI
        Private _dpix, _dpiy As Integer
        Private g As Graphics

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        Public ReadOnly Property DPIX() As Integer
            Get
                ' Every read creates a new Graphics object and disposes it once read, and CInt
                ' rounds the DPI to a whole number, for example 96.0 becomes 96.
                g = Me.CreateGraphics
                _dpix = CInt(g.DpiX)
                g.Dispose()
                Return _dpix
            End Get
        End Property
        Public ReadOnly Property DPIY() As Integer
            Get
                g = Me.CreateGraphics
                _dpiy = CInt(g.DpiY)
                g.Dispose()
                Return _dpiy
            End Get
        End Property

    End Class
End Namespace
