' Holds the state of one print session as a disposable object: selection and page-tracking fields,
' cached settings, preview documents and a set of language renderers. The renderers are exposed
' read-only and are the only members Dispose releases. A flag guards Dispose so that a second call
' does nothing. The configuration flag is read and written through the host's DTE property on
' every access, with no local copy. The solution name is derived from the open solution's full
' path on each read.
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview

Namespace Support
    Partial Friend Class CodePrintSession : Implements System.IDisposable

        Private Const SOURCE_CLASS_NAME As String = "clsCodeProcessor"

#Region " Member Variables and controlling stuff here"
        Private m_lngPrintPosn As Long
        Private m_blnIsVB6 As Boolean
        Private m_strFilePath As String         ' this holds the file path of the selected item TO BE printed
        Private m_blnPrintWholeSol As Boolean   ' variable to hold whether to print whole sol or just project or just file
        Private m_printAll As Boolean
        ''' <summary>
        ''' Created empty along with the object. A SortedList keeps entries ordered by key, so they
        ''' come out in key order whatever order they were added in.
        ''' </summary>
        Private m_sortedItems As System.Collections.SortedList = New System.Collections.SortedList()
        Private m_lngLastPosn As Long
        Private m_intCurrentPage As Integer     ' Holds the current page number being printed
        'for our application
        Private m_outLine As Outline = Nothing
        Private oPreview As S1PrintPreviewControl
        Private itemPointer As Integer
        Private lastActivePage As Integer
        Private oStyle As C1.C1Preview.Style
        Private m_bAttachToTheme As Boolean
        Private m_reqFormat As AddInModule.DocumentKind

        ''' <summary>
        ''' Both hashtables are created along with the object, so code here can add to them without
        ''' first checking for Nothing.
        ''' </summary>
        Private m_sSavedProperties As Hashtable = New Hashtable()
        Private m_cachedSettings As Hashtable = New Hashtable()
        Private m_progressWindow As GenerateProgressWindow
        Private m_BuildDone As Boolean
        Private m_bPrinting As Boolean
        Private m_types As Microsoft.VisualBasic.Collection
        Private m_indexCache As IndexCache = New IndexCache()
        Private CodeItems As VScodePrint2015.clsProjectItemMembers
        Private m_renderBasic As RenderBasic
        Private m_renderCpp As RenderCpp
        Private m_renderCss As RenderCss
        Private m_basicPageRenderer As BasicPageRenderer
        Private m_fontMappedRenderer As FontMappedRenderer
        Private m_basicTableRenderer As BasicTableRenderer
        Private m_textPageRenderer As TextPageRenderer
        ''' <summary>
        ''' Like m_sortedItems, this starts empty and returns its entries in key order.
        ''' </summary>
        Private m_sortedPages As System.Collections.SortedList = New System.Collections.SortedList()
        Private m_pageItems As Microsoft.VisualBasic.Collection
        Private m_bTabbedItem As Boolean  'holds if the windows contain item info that is tabbed
        Private m_messageCode As AddInModule.MessageCode
        Private m_strName As String = ""
        Private m_strTitle As String = ""
        Private m_dblScale As Double
        Private m_sourceRender As S1RenderSourceCode
        Private m_docBody As S1PrintDocument
        Private m_docHeader As S1PrintDocument
        Private m_docFooter As S1PrintDocument
        ''' <summary>
        ''' Starts False explicitly. A session begins with this flag cleared.
        ''' </summary>
        Private m_bFirstTime As Boolean = False

#End Region 'Member Variables and controlling stuff here

#Region " Properties "

        ''' <summary>
        ''' Each renderer property only returns its field and never creates a renderer, so it yields
        ''' Nothing until the field is assigned. Callers don't own the instance, because Dispose
        ''' releases it.
        ''' </summary>
        Friend ReadOnly Property BasicRenderer() As RenderBasic
            Get
                Return m_renderBasic
            End Get
        End Property

        Friend ReadOnly Property CppRenderer() As RenderCpp
            Get
                Return m_renderCpp
            End Get
        End Property

        Friend ReadOnly Property CssRenderer() As RenderCss
            Get
                Return m_renderCss
            End Get
        End Property

        ''' <summary>
        ''' The returned type is BasicPageRenderer. The property name and the type differ here and
        ''' in the next three properties, so choose by the type you need.
        ''' </summary>
        Friend ReadOnly Property JScriptRenderer() As BasicPageRenderer
            Get
                Return m_basicPageRenderer
            End Get
        End Property

        Friend ReadOnly Property PlainTextRenderer() As FontMappedRenderer
            Get
                Return m_fontMappedRenderer
            End Get
        End Property

        Friend ReadOnly Property CSharpRenderer() As BasicTableRenderer
            Get
                Return m_basicTableRenderer
            End Get
        End Property

        Friend ReadOnly Property VBScriptRenderer() As TextPageRenderer
            Get
                Return m_textPageRenderer
            End Get
        End Property

        ''' <summary>
        ''' Write-only, so the value can only be read inside this class, through CodeItems.
        ''' </summary>
        Friend WriteOnly Property ProjectItemMembers() As VScodePrint2015.clsProjectItemMembers
            Set(ByVal Value As VScodePrint2015.clsProjectItemMembers)
                CodeItems = Value
            End Set
        End Property

        Friend Property ConfigurationFlag() As Boolean
            Get
                ' The property is looked up again on every read, with the category, page and item
                ' ids resolved through ResourceLoader.GetString. CBool converts the stored value,
                ' so a value that can't be converted to Boolean raises an exception.
                Dim prop As EnvDTE.Property = AddInModule.SolutionDte.Properties(ResourceLoader.GetString(942), ResourceLoader.GetString(965)).Item(ResourceLoader.GetString(1004))
                Return CBool(prop.Value)
            End Get
            Set(ByVal Value As Boolean)
                Dim prop As EnvDTE.Property = AddInModule.SolutionDte.Properties(ResourceLoader.GetString(942), ResourceLoader.GetString(965)).Item(ResourceLoader.GetString(1004))
                ' Writes the same property the getter reads, so a set followed by a get returns
                ' the new value from the host, not from a cached field.
                prop.Value = Value
            End Set
        End Property

        Private ReadOnly Property SolutionName() As String
            Get
                Dim pos As Integer
                Dim name As String = AddInModule.HostApplication.Solution.FullName
                ' LastIndexOf finds the last occurrence of the separator text. When it is absent
                ' (pos = -1), the full solution path is returned unchanged.
                pos = name.LastIndexOf(ResourceLoader.GetString(1061))
                If pos = -1 Then
                    name = AddInModule.HostApplication.Solution.FullName
                Else
                    ' Keeps the text that starts one character after the match, then removes the
                    ' resource-1064 text from it.
                    name = AddInModule.RemoveText(name.Substring(pos + 1), ResourceLoader.GetString(1064))
                End If
                Return name
            End Get
        End Property
#End Region 'Properties

#Region " SOLUTION EXPLORER"

        ''' <summary>
        ''' WithEvents lets handlers elsewhere in the partial class attach to this window's events
        ''' through Handles clauses.
        ''' </summary>
        Private WithEvents m_winSolutionExplorer As SolutionExplorerWindow
        ''' <summary>
        ''' Created along with the object but not started, so it reports zero elapsed time until
        ''' Start is called.
        ''' </summary>
        Private m_stopwatch As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch()
        Private WithEvents m_S1MultiDocument As S1MultiDocument

        Private WithEvents m_frmPreview As VScodePrint2015.winPrintPreview
        ''' <summary>
        ''' Header and footer tree views start as Nothing and must be assigned before use.
        ''' </summary>
        Private px_header As BelveNex.Controls.wpfTreeview = Nothing
        Private px_footer As BelveNex.Controls.wpfTreeview = Nothing

#End Region

#Region " Registration "

        Private m_bReadOK As Boolean
        Private WithEvents CheckRegistration As VScodePrint2015.clsChabiWala

#End Region

#Region " IDisposable Support "

        ''' <summary>
        ''' Disposing releases the renderers and then suppresses finalization.
        ''' </summary>
        Friend Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            'Call dispose so garbage collector knows never to clean up what has already been cleaned up
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region


        ''' <summary>
        ''' Set once cleanup has run, so any later Dispose call is a no-op.
        ''' </summary>
        Private m_disposed As Boolean

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not m_disposed Then
                ' Only the disposing path releases the renderers. Each is checked for Nothing,
                ' because any of them may never have been assigned.
                If disposing Then
                    If m_renderBasic IsNot Nothing Then m_renderBasic.Dispose()
                    If m_renderCpp IsNot Nothing Then m_renderCpp.Dispose()
                    If m_renderCss IsNot Nothing Then m_renderCss.Dispose()
                    If m_basicPageRenderer IsNot Nothing Then m_basicPageRenderer.Dispose()
                    If m_fontMappedRenderer IsNot Nothing Then m_fontMappedRenderer.Dispose()
                    If m_basicTableRenderer IsNot Nothing Then m_basicTableRenderer.Dispose()
                    If m_textPageRenderer IsNot Nothing Then m_textPageRenderer.Dispose()
                End If
                ' Set whether or not disposing is True, so a finalizer-style call also marks the
                ' object done.
                m_disposed = True
            End If
        End Sub

    End Class
End Namespace
