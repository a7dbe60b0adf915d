' Helper types nested in the print options window. ComboItem pairs a display label with a code:
' ToString returns the label, so a list control that renders items by ToString shows it, while
' Value hands back the code. ColorEntry gains a Color property that reads and writes the
' structure's _brush field.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports System.Windows.Media
Imports Microsoft.VisualStudio.Shell

Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow

#Region "Classes"

#Region "ComboItem"

    Private Class ComboItem
        Private m_Code As String
        Private _label As String

        Public Sub New(label As String, code As String)
            MyBase.New()
            Me._label = label
            Me.m_Code = code
        End Sub

        ''' <summary>
        ''' Returns the code passed to the constructor, never the label, so selection handling works
        ''' with codes.
        ''' </summary>
        Friend ReadOnly Property Value() As String
            Get
                Return Me.m_Code
            End Get
        End Property

        ''' <summary>
        ''' The label is the text a combo box displays for the item.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me._label
        End Function

    End Class

#End Region

#Region "ColorEntry"

    Partial Public Structure ColorEntry

        Public Property Color As SolidColorBrush
            Get
                Return _brush
            End Get
            Set(value As SolidColorBrush)
                _brush = value
            End Set
        End Property
    End Structure

#End Region

#End Region

End Class
End Namespace
