Imports C1.C1Preview
Imports BelveNex
Imports BelveNex.PrintPreview


Namespace Support

    Friend Class RenderBase
        Private Const cModulename As String = "clsRenderBase"

        Private mStyle As Style
        Private mWindow As SolutionExplorerWindow
        Private mRenderSourceCode As S1RenderSourceCode
        Private miCurrentLine As Integer
        Private mOutlinesByEndLineNumber As SortedList
        Private mOutlinesByStartLineNumber As SortedList
        Private mblnClosedOutlines As Boolean
        Private mOptions As PrintJobData
        Private mblnStopped As Boolean = True

        Friend Sub New(ByRef RenderSourceCode As S1RenderSourceCode, ByRef Window As SolutionExplorerWindow,
                       ByVal Outlines As SortedList)
            Me.mRenderSourceCode = RenderSourceCode
            Me.mRenderSourceCode.OutlinesByStartLineNumber = Outlines
            Me.mWindow = Window
            Me.mOutlinesByStartLineNumber = Outlines
            Me.mblnClosedOutlines = False
            Me.mRenderSourceCode.OutputCodeInClosedOutlines = AddInModule.PrintSettings.RenderToPageView.AutoCollapse
            Me.mblnStopped = True
        End Sub

        Friend Property RenderStyle() As Style
            Get
                Return Me.mStyle
            End Get
            Set(ByVal Value As Style)
                Me.mStyle = Value
            End Set
        End Property

        Public Property Outlines() As SortedList
            Get
                Return Me.mOutlinesByStartLineNumber
            End Get
            Set(ByVal Value As SortedList)
                Me.mOutlinesByStartLineNumber = Value
                If Me.mOutlinesByEndLineNumber Is Nothing Then
                    Me.mOutlinesByEndLineNumber = New SortedList()
                Else
                    Me.mOutlinesByEndLineNumber.Clear()
                End If

                For l As Integer = 0 To Me.mOutlinesByStartLineNumber.Count - 1
                    Dim myOutline As BelveNex.Outlines.Outline = CType(Me.mOutlinesByStartLineNumber.GetByIndex(l), BelveNex.Outlines.Outline)
                    If Not Me.mOutlinesByEndLineNumber.ContainsKey(myOutline.EndLine) Then
                        Me.mOutlinesByEndLineNumber.Add(myOutline.EndLine, myOutline)
                    End If
                Next
            End Set
        End Property

        ''' <summary>
        ''' The parser of the renderer's languages; Nothing renders the lines as plain code.
        ''' </summary>
        Protected Overridable ReadOnly Property Parser() As LineParser
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Renders one file's lines into the source code area with this renderer's parser.
        ''' </summary>
        Friend Sub Render(job As PrintJob, lines As IEnumerable(Of String), items As SortedList, outlines As SortedList)
            job.RenderFile(mRenderSourceCode, Parser, lines, items, outlines)
        End Sub

#Region "Public Properties"
        Public Property Options() As PrintJobData
            Get
                Return Me.mOptions
            End Get
            Set(ByVal Value As PrintJobData)
                Me.mOptions = Value
            End Set

        End Property
#End Region

#Region "Private Properties"
        Private ReadOnly Property SolutionName() As String
            Get
                Dim solutionPath As String = AddInModule.HostApplication.Solution.FullName
                Dim loc As Integer = solutionPath.LastIndexOf(ResourceLoader.GetString(1061))

                If loc = -1 Then

                    solutionPath = AddInModule.HostApplication.Solution.FullName

                Else

                    solutionPath = AddInModule.RemoveText(solutionPath.Substring(loc + 1), ResourceLoader.GetString(1064))

                End If

                Return solutionPath
            End Get


        End Property
#End Region


    End Class
End Namespace
