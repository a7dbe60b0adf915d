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
        Private mBasicProperties As IndexCache
        Private mlegacyRenderSourceCode As CppParser
        Private mRenderSourceCode As S1RenderSourceCode
        Private mVariables As SortedList
        Private mSymbolType As AddInModule.ElementTag
        Private mConnectionAnalyser As ConnectionAnalyser
        Private blnIsDecl As Boolean

        Friend Sub New(ByVal DocOutput As SolutionExplorerWindow, ByRef RenderworkCode As S1RenderSourceCode,
                       ByRef SourceCodeProperties As SortedList, ByRef BasicProperties As IndexCache,
                       ByRef CppVariables As SortedList)

            MyBase.New(RenderworkCode, DocOutput, CppVariables)

            Me.mRenderSourceCode = RenderworkCode


            Me.mVariables = CppVariables
            Me.mhtDeclaredVariables = SourceCodeProperties
            Me.mBasicProperties = BasicProperties
            Me.mblnInBlock = False
            Me.blnInIF = False
            Me.mlegacyRenderSourceCode = New CppParser()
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
                Return mlegacyRenderSourceCode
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
