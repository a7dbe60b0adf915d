Imports C1.C1Preview
Imports BelveNex.PrintPreview

Namespace Support
    Partial Friend Class RenderCpp
        Inherits RenderBase
        Implements IDisposable

        Private Const cModuleName As String = "clsRenderCPP"

        Private mColScopeCheck As New ArrayList()
        Private mColInBlock As New ArrayList()
        Private mblnInBlock As Boolean
        Private blnInIF As Boolean
        Private mhtDeclaredVariables As New SortedList()
        Private miIndentLevel As Integer
        Private mCurrentOutline As BelveNex.Outlines.Outline
        Private mStyle As Style
        Private mstrBlockVariable As String
        Private mIndexCache As IndexCache
        Private mParser As CppParser
        Private mRenderSourceCode As S1RenderSourceCode
        Private mOutlines As SortedList
        Private mSymbolType As AddInModule.ElementTag
        Private mConnectionAnalyser As ConnectionAnalyser
        Private blnIsDecl As Boolean

        Friend Sub New(ByVal Window As SolutionExplorerWindow, ByRef RenderSourceCode As S1RenderSourceCode,
                       ByRef SourceCodeProperties As SortedList, ByRef Cache As IndexCache,
                       ByRef Outlines As SortedList)

            MyBase.New(RenderSourceCode, Window, Outlines)

            Me.mRenderSourceCode = RenderSourceCode


            Me.mOutlines = Outlines
            Me.mhtDeclaredVariables = SourceCodeProperties
            Me.mIndexCache = Cache
            Me.mblnInBlock = False
            Me.blnInIF = False
            Me.mParser = New CppParser()
            Me.mConnectionAnalyser = New ConnectionAnalyser()
        End Sub

        Friend WriteOnly Property OutlineMapSource() As SortedList
            Set(ByVal Value As SortedList)
                Me.mhtDeclaredVariables.Clear()
                For l As Integer = 0 To Value.Count - 1
                    Me.mhtDeclaredVariables.Add(Value.GetKey(l), Value.GetByIndex(l))
                Next
            End Set
        End Property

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
            If disposing AndAlso mConnectionAnalyser IsNot Nothing Then mConnectionAnalyser.Dispose()
            mConnectionAnalyser = Nothing
        End Sub

    End Class
End Namespace
