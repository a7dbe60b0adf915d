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
        Private mIndexCache As New IndexCache()
        Private mParser As CssParser
        Private mRenderSourceCode As S1RenderSourceCode
        Private mOutlines As SortedList
        Private mDocumentKind As AddInModule.DocumentKind
        Private mSymbolType As AddInModule.ElementTag
        Private mblnIsDecl As Boolean

        Friend Sub New(ByVal Window As SolutionExplorerWindow, ByRef RenderSourceCode As S1RenderSourceCode,
                       ByRef SourceCodeProperties As SortedList, ByRef Cache As IndexCache,
                       ByRef Outlines As SortedList)

            MyBase.New(RenderSourceCode, Window, Outlines)

            Me.mRenderSourceCode = RenderSourceCode

            Me.mhtDeclaredVariables = SourceCodeProperties
            Me.mIndexCache = Cache
            Me.mOutlines = Outlines
            Me.mblnInIF = False
            Me.mblnInBlock = False
            Me.mParser = New CssParser()
        End Sub

        Protected Overrides ReadOnly Property Parser() As LineParser
            Get
                Return mParser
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
