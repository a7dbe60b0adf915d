' Five internal classes support printing a source document, and each implements the same guarded
' Dispose pattern. BasicPageRenderer, BasicTableRenderer and TextPageRenderer each take the
' caller's render source, picture list, index cache and outline list by reference in their
' constructors, then pass the render source, window and outlines on to RenderBase. Each supplies
' the base class with its own line parser through the overridden Parser property.
' FontMappedRenderer builds a RenderBasic and a BasicTableRenderer that share its lists and cache,
' and it fills a font table keyed by parse context kind. PrintLayout measures the printable page
' width in twips from the document's page settings.
Imports System.ComponentModel

Namespace Support
    Partial Friend Class BasicPageRenderer
        Inherits RenderBase
        Implements IDisposable

        ''' <summary>
        ''' Line and block buffers start empty for each instance and are not shared with the nested
        ''' or sibling renderers.
        ''' </summary>
        Private m_LineList As New ArrayList
        Private m_BlockList As New ArrayList
        ''' <summary>
        ''' Both lexer flags start False and are reset again in the constructor, so a new renderer
        ''' never begins inside a comment or string.
        ''' </summary>
        Private m_InComment As Boolean
        Private m_InString As Boolean
        ''' <summary>
        ''' The SortedList created here is replaced in the constructor by the caller's list. After
        ''' that, this field points at the caller's object, not at a private copy.
        ''' </summary>
        Private m_PictureList As New SortedList
        Private m_LineCount As Integer
        Private m_Outline As BelveNex.Outlines.Outline
        Private m_Style As C1.C1Preview.Style
        Private m_CurrentLine As String
        Private m_IndexCache As IndexCache
        ''' <summary>
        ''' Created in the constructor and returned through Parser, so the base class works with
        ''' this renderer's own JScriptParser.
        ''' </summary>
        Private m_Parser As JScriptParser
        Private m_RenderSource As BelveNex.PrintPreview.S1RenderSourceCode
        Private m_Outlines As SortedList
        Private m_ElementTag As AddInModule.ElementTag
        Private m_Analyser As ConnectionAnalyser
        Private Const MODULE_NAME As String = "clsRenderBasic"
        Private m_Disposed As Boolean

        ''' <summary>
        ''' Replaces the contents of the held picture list with those of Value, copying pairs in
        ''' Value's sorted index order. Because the held list is the one passed to the constructor,
        ''' every other holder of that list sees the change as well.
        ''' </summary>
        Friend WriteOnly Property Pages() As SortedList
            Set(ByVal Value As SortedList)

                ' Clearing first keeps SortedList.Add from throwing on keys left over from an
                ' earlier assignment. If Value is the very list held here, this empties it and the
                ' loop then copies nothing.
                m_PictureList.Clear()

                Dim i As Integer

                ' Runs from 0 to Count - 1, so an empty Value leaves the held list empty. A
                ' Nothing Value fails here on Count, after the clear has already run.
                For i = 0 To Value.Count - 1

                    m_PictureList.Add(Value.GetKey(i), Value.GetByIndex(i))

                Next

            End Set

        End Property

        ''' <summary>
        ''' The ByRef parameters are only read here, never reassigned. The fields therefore hold the
        ''' same objects the caller passed, and the caller's variables keep their own references.
        ''' </summary>
        Friend Sub New(ByVal Window As SolutionExplorerWindow, _
                            ByRef rs As BelveNex.PrintPreview.S1RenderSourceCode, _
                            ByRef NewPictureList As SortedList, _
                            ByRef Cache As IndexCache, _
                            ByRef Outlines As SortedList)
            ' The base constructor runs before the field initializers and the lines below. Any
            ' read of Parser from inside it would still find m_Parser set to Nothing.
            MyBase.New(rs, Window, Outlines)

            ' NewPictureList bleibt eine reine ReferenceListe

            m_RenderSource = rs
            ' Discards the SortedList from the field initializer and adopts the caller's list, so
            ' Pages later writes through to that shared list.
            m_PictureList = NewPictureList
            m_IndexCache = Cache
            m_Outlines = Outlines
            m_InString = False
            m_InComment = False
            ' Each renderer owns its parser and analyser. Only the analyser is released in
            ' Dispose.
            m_Parser = New JScriptParser
            m_Analyser = New ConnectionAnalyser
        End Sub


        ''' <summary>
        ''' Hands RenderBase the parser created in the constructor. It returns Nothing before the
        ''' constructor body has run.
        ''' </summary>
        Protected Overrides ReadOnly Property Parser() As LineParser
            Get
                Return m_Parser
            End Get
        End Property

        ''' <summary>
        ''' Performs the full cleanup, then suppresses finalization because nothing is left for a
        ''' finalizer to do.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub



        ''' <summary>
        ''' The m_Disposed flag makes repeated calls harmless. When disposing is False, the analyser
        ''' reference is dropped without calling its Dispose.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_Disposed Then
                ' Checks for Nothing because an earlier call, or a failed constructor, can leave
                ' the field empty.
                If disposing AndAlso m_Analyser IsNot Nothing Then m_Analyser.Dispose()
                m_Analyser = Nothing
                m_Disposed = True
            End If
        End Sub

    End Class
    Partial Friend Class FontMappedRenderer
        Inherits RenderBase
        Implements IDisposable

        Private Const MODULE_NAME As String = "clsRenderBasic"

        ''' <summary>
        ''' Per-instance state. The picture list, cache and outlines below are replaced by shared
        ''' references in the constructor.
        ''' </summary>
        Private m_LineList As New ArrayList
        Private m_InComment As Boolean
        Private m_InString As Boolean
        Private m_PictureList As New SortedList
        Private m_LineCount As Integer
        Private m_Outline As BelveNex.Outlines.Outline
        Private m_SearchState As AddInModule.SearchState
        Private m_Style As C1.C1Preview.Style
        ''' <summary>
        ''' Set True in the constructor and not changed in the code here.
        ''' </summary>
        Private m_UseFontMap As Boolean
        Private m_Window As SolutionExplorerWindow
        Private m_CurrentLine As String
        Private m_FontMap As FontMap
        ''' <summary>
        ''' The IndexCache built by this initializer is discarded when the constructor assigns the
        ''' caller's Cache.
        ''' </summary>
        Private m_IndexCache As New IndexCache
        Private m_Context As ParseContext
        Private m_BasicRenderer As RenderBasic
        Private m_TableRenderer As BasicTableRenderer
        Private m_RenderSource As BelveNex.PrintPreview.S1RenderSourceCode
        Private m_Outlines As SortedList
        Private m_DocumentKind As AddInModule.DocumentKind
        Private m_ElementTag As AddInModule.ElementTag
        Private m_LastDocumentKind As AddInModule.DocumentKind
        Private m_Disposed As Boolean


        ''' <summary>
        ''' A value type, so FontMap stores a boxed copy. Changing the properties of an entry read
        ''' back from the map does not update the stored entry unless it is added again.
        ''' </summary>
        Friend Structure FontMapEntry
            Private m_Kind As ParseContext.ContextKind
            Private m_PrimaryFont As BelveNex.PrintPreview.enFonts
            Private m_SecondaryFont As BelveNex.PrintPreview.enFonts
            Private m_TertiaryFont As BelveNex.PrintPreview.enFonts
            Private m_FallbackFont As BelveNex.PrintPreview.enFonts

            ''' <summary>
            ''' The constructor's parameter order differs from the field order: the third argument
            ''' becomes TertiaryFont and the fourth becomes SecondaryFont.
            ''' </summary>
            Friend Sub New(ByVal Kind As ParseContext.ContextKind, _
                           ByVal PrimaryFont As BelveNex.PrintPreview.enFonts, _
                           ByVal TertiaryFont As BelveNex.PrintPreview.enFonts, _
                           ByVal SecondaryFont As BelveNex.PrintPreview.enFonts, _
                           ByVal FallbackFont As BelveNex.PrintPreview.enFonts)
                m_Kind = Kind
                m_PrimaryFont = PrimaryFont
                m_SecondaryFont = SecondaryFont
                m_TertiaryFont = TertiaryFont
                m_FallbackFont = FallbackFont
            End Sub

            Friend Property Kind() As ParseContext.ContextKind
                Get
                    Return m_Kind
                End Get
                Set(ByVal Value As ParseContext.ContextKind)
                    m_Kind = Value
                End Set
            End Property

            Friend Property PrimaryFont() As BelveNex.PrintPreview.enFonts
                Get
                    Return m_PrimaryFont
                End Get
                Set(ByVal Value As BelveNex.PrintPreview.enFonts)
                    m_PrimaryFont = Value
                End Set
            End Property

            Friend Property SecondaryFont() As BelveNex.PrintPreview.enFonts
                Get
                    Return m_SecondaryFont
                End Get
                Set(ByVal Value As BelveNex.PrintPreview.enFonts)
                    m_SecondaryFont = Value
                End Set
            End Property

            Friend Property TertiaryFont() As BelveNex.PrintPreview.enFonts
                Get
                    Return m_TertiaryFont
                End Get
                Set(ByVal Value As BelveNex.PrintPreview.enFonts)
                    m_TertiaryFont = Value
                End Set
            End Property

            Friend Property FallbackFont() As BelveNex.PrintPreview.enFonts
                Get
                    Return m_FallbackFont
                End Get
                Set(ByVal Value As BelveNex.PrintPreview.enFonts)
                    m_FallbackFont = Value
                End Set
            End Property
        End Structure


        Partial Private Class FontMap
            Inherits DictionaryBase

            ''' <summary>
            ''' The empty constructor leaves the inherited DictionaryBase storage empty until Add is
            ''' called.
            ''' </summary>
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Uses the entry's Kind as the key. Adding a second entry with the same Kind throws,
            ''' so each context kind can map to one entry only.
            ''' </summary>
            Friend Sub Add(ByVal entry As FontMapEntry)
                Dictionary.Add(entry.Kind, entry)
            End Sub
        End Class


        ''' <summary>
        ''' Takes the same arguments as the other renderers. It also creates two nested renderers
        ''' and fills the font map, so one instance carries three renderers over the same shared
        ''' lists.
        ''' </summary>
        Friend Sub New(ByVal Window As SolutionExplorerWindow, _
                            ByRef rs As BelveNex.PrintPreview.S1RenderSourceCode, _
                            ByRef NewPictureList As SortedList, _
                            ByRef Cache As IndexCache, _
                            ByRef Outlines As SortedList)
            ' The base constructor receives the original rs and Outlines arguments, which are the
            ' same objects later handed to the nested renderers.
            MyBase.New(rs, Window, Outlines)

            ' NewPictureList bleibt eine reine ReferenceListe

            m_Window = Window
            m_RenderSource = rs
            m_PictureList = NewPictureList
            m_IndexCache = Cache
            m_Outlines = Outlines
            m_InString = False
            m_InComment = False
            ' A fresh ParseContext for each instance. It is not passed to either nested renderer.
            m_Context = New ParseContext
            ' Both nested renderers receive the same picture list, cache and outlines as this
            ' renderer. They must be built after those fields are assigned above, or they would
            ' receive the earlier values.
            m_BasicRenderer = New RenderBasic(m_Window, m_RenderSource, m_PictureList, m_IndexCache, m_Outlines)
            m_TableRenderer = New BasicTableRenderer(m_Window, m_RenderSource, m_PictureList, m_IndexCache, m_Outlines)
            ' The map must exist before the With block below adds its entries.
            m_FontMap = New FontMap
            m_UseFontMap = True
            ' The search state starts with the default language style, left alignment, and both
            ' bki and bkm set to False.
            m_SearchState = New AddInModule.SearchState
            With m_SearchState
                .Language = ParseContext.ContextStyle.Default
                .Alignment = AddInModule.Alignment.Left
                .bki = False
                .bkm = False
            End With

            ' Adds 21 entries, each for a different ContextKind, so no Add call throws on a
            ' duplicate key.
            With m_FontMap
                ' Because of the constructor's argument order, this entry gets primary 13,
                ' tertiary 44, secondary 31 and fallback 1.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Standard, _
                         CType(13, BelveNex.PrintPreview.enFonts), _
                         CType(44, BelveNex.PrintPreview.enFonts), _
                         CType(31, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Kapitel, _
                         CType(14, BelveNex.PrintPreview.enFonts), _
                         CType(45, BelveNex.PrintPreview.enFonts), _
                         CType(32, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Titel, _
                         CType(14, BelveNex.PrintPreview.enFonts), _
                         CType(46, BelveNex.PrintPreview.enFonts), _
                         CType(33, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Vorbemerkungen_Gang, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(47, BelveNex.PrintPreview.enFonts), _
                         CType(34, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                ' This kind and __Überschrift4 through __Überschrift8 set the same value, 1, in
                ' every slot, so all their fonts are alike.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift1, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                ' The only entry whose fallback is not 1: primary and fallback are both 15,
                ' tertiary is 48 and secondary is 35.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift2, _
                        CType(15, BelveNex.PrintPreview.enFonts), _
                        CType(48, BelveNex.PrintPreview.enFonts), _
                        CType(35, BelveNex.PrintPreview.enFonts), _
                        CType(15, BelveNex.PrintPreview.enFonts)))


                ' The four values here match the __Formular entry further down, so both kinds
                ' resolve to the same fonts.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Tabelle_Titel, _
                         CType(20, BelveNex.PrintPreview.enFonts), _
                         CType(49, BelveNex.PrintPreview.enFonts), _
                         CType(36, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                ' Only the fourth argument differs from 1, so just the secondary font is 37.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift3, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(37, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift4, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift5, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))


                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift6, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift7, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Überschrift8, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Meldung, _
                         CType(16, BelveNex.PrintPreview.enFonts), _
                         CType(54, BelveNex.PrintPreview.enFonts), _
                         CType(41, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Legend20, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(50, BelveNex.PrintPreview.enFonts), _
                         CType(40, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                ' Primary, tertiary and secondary all share the value 25 here.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__FormularNumerical, _
                         CType(25, BelveNex.PrintPreview.enFonts), _
                         CType(25, BelveNex.PrintPreview.enFonts), _
                         CType(25, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Status, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(55, BelveNex.PrintPreview.enFonts), _
                         CType(42, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                ' Only the primary font differs from 1 in this entry.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Fortsetzung, _
                         CType(19, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Formular, _
                         CType(20, BelveNex.PrintPreview.enFonts), _
                         CType(49, BelveNex.PrintPreview.enFonts), _
                         CType(36, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Seitenzahl, _
                         CType(1, BelveNex.PrintPreview.enFonts), _
                         CType(56, BelveNex.PrintPreview.enFonts), _
                         CType(43, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

                ' Like __FormularNumerical, the first three slots share one value, here 3.
                .Add(New FontMappedRenderer.FontMapEntry(ParseContext.ContextKind.__Seitenzahl_Einzug, _
                         CType(3, BelveNex.PrintPreview.enFonts), _
                         CType(3, BelveNex.PrintPreview.enFonts), _
                         CType(3, BelveNex.PrintPreview.enFonts), _
                         CType(1, BelveNex.PrintPreview.enFonts)))

            End With
        End Sub


        ''' <summary>
        ''' Disposes the nested renderers through the protected overload below.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Disposes both nested renderers only when disposing is True. The references are cleared
        ''' in either case, and the flag stops a second pass.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_Disposed Then
                ' The shared picture list, cache and outlines are not touched here, because the
                ' caller still holds them.
                If disposing Then
                    If m_BasicRenderer IsNot Nothing Then m_BasicRenderer.Dispose()
                    If m_TableRenderer IsNot Nothing Then m_TableRenderer.Dispose()
                End If
                m_BasicRenderer = Nothing
                m_TableRenderer = Nothing
                m_Disposed = True
            End If
        End Sub

    End Class

    Partial Friend Class PrintLayout
        Implements IDisposable

        ''' <summary>
        ''' 720 twips make half an inch, since an inch is 1440 twips.
        ''' </summary>
        Private Const TWIPS_HALF_INCH As Long = 720
        ''' <summary>
        ''' The key is read from resources once per instance, when the field initializer runs.
        ''' </summary>
        Private m_MarginKey As String = ResourceLoader.kr(47861)
        Private m_RenderArea As BelveNex.PrintPreview.S1RenderArea
        Private m_RowCount As Integer = 0
        Private m_Table As C1.C1Preview.RenderTable
        Private m_Document As BelveNex.PrintPreview.S1PrintDocument
        Private m_Window As SolutionExplorerWindow
        Private m_Disposed As Boolean

        ''' <summary>
        ''' Width of the page minus its left and right margins, all in twips. Example: a 12240-twip
        ''' page with 1440-twip margins on both sides gives 12240 - 1440 - 1440 = 9360.
        ''' </summary>
        Private ReadOnly Property PrintableWidth() As Long
            Get
                With m_Document
                    Dim lngWidth As Long

                    ' Each measure is converted and rounded to Long on its own before subtracting.
                    ' Margins wider than the page give a negative result, because nothing clamps
                    ' it.
                    lngWidth = CLng(.PageLayout.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twips))
                    lngWidth = lngWidth - CLng(.PageLayout.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twips))
                    lngWidth = lngWidth - CLng(.PageLayout.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twips))

                    ' Reads m_Document, which the constructor does not set. It must be assigned
                    ' before this property is used, or the With block fails on Nothing.
                    PrintableWidth = lngWidth
                End With
            End Get
        End Property

        ''' <summary>
        ''' Leaves the document, render area and table references as Nothing, and the row count at
        ''' 0.
        ''' </summary>
        Friend Sub New()


        End Sub


        ''' <summary>
        ''' Runs the guarded overload below and skips finalization.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Only drops references, whatever the value of disposing. None of the held objects has its
        ''' own Dispose called here.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_Disposed Then
                m_Table = Nothing
                m_RenderArea = Nothing
                m_Document = Nothing
                m_Disposed = True
            End If
        End Sub

    End Class
    Partial Friend Class BasicTableRenderer
        Inherits RenderBase
        Implements IDisposable

        ''' <summary>
        ''' Same per-instance buffers and flags as BasicPageRenderer. Only the parser type differs.
        ''' </summary>
        Private m_LineList As New ArrayList
        Private m_BlockList As New ArrayList
        Private m_InComment As Boolean
        Private m_InString As Boolean
        Private m_PictureList As New SortedList
        Private m_LineCount As Integer
        Private m_Outline As BelveNex.Outlines.Outline
        Private m_Style As C1.C1Preview.Style
        Private m_CurrentLine As String
        Private m_IndexCache As IndexCache
        ''' <summary>
        ''' A SharpParser, which this class returns through Parser in place of the JScriptParser
        ''' used by BasicPageRenderer.
        ''' </summary>
        Private m_Parser As SharpParser
        Private m_RenderSource As BelveNex.PrintPreview.S1RenderSourceCode
        Private m_Outlines As SortedList
        Private m_ElementTag As AddInModule.ElementTag
        Private m_Analyser As ConnectionAnalyser
        Private Const MODULE_NAME As String = "clsRenderBasic"
        Private m_Disposed As Boolean

        ''' <summary>
        ''' Clears the shared picture list and refills it from Value in index order. If Value is the
        ''' held list itself, nothing is copied back.
        ''' </summary>
        Friend WriteOnly Property Pages() As SortedList
            Set(ByVal Value As SortedList)

                m_PictureList.Clear()

                Dim i As Integer

                For i = 0 To Value.Count - 1

                    m_PictureList.Add(Value.GetKey(i), Value.GetByIndex(i))

                Next

            End Set

        End Property

        ''' <summary>
        ''' FontMappedRenderer calls this with its own shared picture list, cache and outlines, so
        ''' those objects are common to both renderers.
        ''' </summary>
        Friend Sub New(ByVal Window As SolutionExplorerWindow, _
                            ByRef rs As BelveNex.PrintPreview.S1RenderSourceCode, _
                            ByRef NewPictureList As SortedList, _
                            ByRef Cache As IndexCache, _
                            ByRef Outlines As SortedList)
            MyBase.New(rs, Window, Outlines)

            ' NewPictureList bleibt eine reine ReferenceListe

            m_RenderSource = rs
            ' Replaces the initializer's empty SortedList with the caller's list, so Pages writes
            ' into that shared object.
            m_PictureList = NewPictureList
            m_IndexCache = Cache
            m_Outlines = Outlines
            m_InString = False
            m_InComment = False
            ' The parser must be assigned here because the Parser override returns this field as
            ' it is.
            m_Parser = New SharpParser
            m_Analyser = New ConnectionAnalyser
        End Sub


        Protected Overrides ReadOnly Property Parser() As LineParser
            Get
                Return m_Parser
            End Get
        End Property

        ''' <summary>
        ''' Disposes through the guarded overload below and suppresses finalization.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Calls Dispose on the analyser only when disposing is True. The reference is cleared
        ''' either way, and m_Disposed makes later calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_Disposed Then
                If disposing AndAlso m_Analyser IsNot Nothing Then m_Analyser.Dispose()
                m_Analyser = Nothing
                m_Disposed = True
            End If
        End Sub

    End Class
    Partial Friend Class TextPageRenderer
        Inherits RenderBase
        Implements IDisposable

        Private Const MODULE_NAME As String = "clsRenderText"
        Private m_LineList As New ArrayList
        Private m_InComment As Boolean
        Private m_InString As Boolean
        ''' <summary>
        ''' No initializer here, unlike the other renderers, so the field is Nothing until the
        ''' constructor assigns the caller's list.
        ''' </summary>
        Private m_PictureList As SortedList
        Private m_LineCount As Integer
        Private m_Style As C1.C1Preview.Style
        Private m_IndexCache As IndexCache
        Private m_RenderSource As BelveNex.PrintPreview.S1RenderSourceCode
        Private m_Parser As BasicParser
        Private m_Outlines As SortedList
        Private m_ElementTag As AddInModule.ElementTag
        Private m_Analyser As ConnectionAnalyser
        Private m_Disposed As Boolean

        ''' <summary>
        ''' Same wiring as the other renderers, but this one builds a BasicParser for the base class
        ''' to use.
        ''' </summary>
        Friend Sub New(ByVal Window As SolutionExplorerWindow, _
                            ByRef rs As BelveNex.PrintPreview.S1RenderSourceCode, _
                            ByRef NewPictureList As SortedList, _
                            ByRef Cache As IndexCache, _
                            ByRef Outlines As SortedList)
            MyBase.New(rs, Window, Outlines)

            ' NewPictureList bleibt eine reine ReferenceListe

            m_RenderSource = rs
            ' Holds the caller's list by reference. This class has no Pages setter in the code
            ' shown here.
            m_PictureList = NewPictureList
            m_IndexCache = Cache
            m_Outlines = Outlines
            m_InString = False
            m_InComment = False
            ' Returned unchanged by Parser, so the base class reads lines with a BasicParser for
            ' this renderer.
            m_Parser = New BasicParser
            m_Analyser = New ConnectionAnalyser
        End Sub


        ''' <summary>
        ''' Returns Nothing if it is read before the constructor body runs, for example from within
        ''' MyBase.New.
        ''' </summary>
        Protected Overrides ReadOnly Property Parser() As LineParser
            Get
                Return m_Parser
            End Get
        End Property

        ''' <summary>
        ''' Runs the cleanup once through the overload below, then tells the runtime that
        ''' finalization is not needed.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Guarded by m_Disposed, so calling it twice disposes the analyser only once.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_Disposed Then
                ' When disposing is False, only the reference is released and the analyser's own
                ' Dispose is not called.
                If disposing AndAlso m_Analyser IsNot Nothing Then m_Analyser.Dispose()
                m_Analyser = Nothing
                m_Disposed = True
            End If
        End Sub

    End Class
End Namespace
