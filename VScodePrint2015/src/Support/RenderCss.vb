Imports C1.C1Preview
Imports BelveNex.PrintPreview

Namespace Support
    Partial Friend Class RenderCss
        Inherits RenderBase
        Implements IDisposable

        Private Const cModuleName As String = "clsRenderCSS"

        Private mColScopeCheck As New ArrayList()
        Private mColInBlock As New ArrayList()
        Private mblnInBlock As Boolean
        Private mblnInIF As Boolean
        Private mhtDeclaredVariables As New SortedList()
        Private miIndentLevel As Integer
        Private mCurrentOutline As BelveNex.Outlines.Outline
        Private mStyle As Style
        Private mstrBlockVariable As String
        Private mBasicProperties As New IndexCache()
        Private mlegacyRenderSourceCode As ParserState
        Private mRenderSourceCode As S1RenderSourceCode
        Private mVariables As SortedList
        Private mDocumentKind As AddInModule.DocumentKind
        Private mSymbolType As AddInModule.ElementTag
        Private mblnIsDecl As Boolean

        Friend Sub New(ByVal DocOutput As SolutionExplorerWindow, ByRef RenderworkCode As S1RenderSourceCode,
                       ByRef SourceCodeProperties As SortedList, ByRef BasicProperties As IndexCache,
                       ByRef CSSVariables As SortedList)

            MyBase.New(RenderworkCode, DocOutput, CSSVariables)

            Me.mRenderSourceCode = RenderworkCode

            Me.mhtDeclaredVariables = SourceCodeProperties
            Me.mBasicProperties = BasicProperties
            Me.mVariables = CSSVariables
            Me.mblnInIF = False
            Me.mblnInBlock = False
            Me.mlegacyRenderSourceCode = New ParserState()
        End Sub

        Protected Overrides ReadOnly Property Parser() As LineParser
            Get
                Return mlegacyRenderSourceCode
            End Get
        End Property

        Friend Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                mColScopeCheck.Clear()
                mColInBlock.Clear()
            End If
        End Sub

    End Class


End Namespace
