' Keeps the print options: integer printer options behind properties, and many Friend fields that
' other code reads and writes directly. Each property setter stores the value in its private field
' and, in the same step, writes it to a value in the host application's property collection, so
' the host's stored settings follow every change. Getters never read the host back, and five of
' them report 2 instead of the stored value when the host says the feature is unsupported.
Imports BelveNex.PrintPreview

Namespace Support
    Partial Friend Class PrintSettings
        Implements IDisposable

        Private Const msClass As String = "clsOptions"

#Region "Global Options"
        Private mi_Orientation As Integer
        Private mi_Duplex As Integer
        Private mi_Collate As Integer
        Private mi_Scale As Integer
        Private mi_Quality As Integer
        Private mi_Resolution As Integer
        Private mi_Density As Integer
        Private mi_Contrast As Integer
        Private mi_PaperSize As Integer
#End Region

#Region "Printing Standard Options Instance"
        ''' <summary>
        ''' These fields are reached directly by the rest of the assembly, and unlike the properties
        ''' below they are not copied to the host.
        ''' </summary>
        Friend _fileName As String
        Friend _headerInfo As AddInModule.ColorSpec
        Friend _footerInfo As AddInModule.Header
        Friend _pageInfo As AddInModule.FooterSpec
        Friend _marginInfo As AddInModule.Caption
        Friend _sections As AddInModule.PairDescriptor()
        Friend _layout As AddInModule.ReportOptions
        Friend _watermark As AddInModule.ExportOption
        Friend _outputPath As String
        Friend _fonts As clsFonts
        Friend _colorScheme As AddInModule.ViewSettings
        Friend _printerSettings As AddInModule.LayoutSet
        Friend _exportOptions As AddInModule.PrintOptions
        Friend _template As AddInModule.Quota
        Friend _bookmarks As AddInModule.PageSetup
        Friend _annotations As AddInModule.ZoomSetting
        Friend _tableOfContents As AddInModule.NoteText
        Friend _outline As AddInModule.FileNames
        Friend _imageSettings As AddInModule.EdgeFlags
        Friend _hyperlinks As AddInModule.SafeString
        Friend _searchOptions As AddInModule.ToggleState
        Friend _cache As Hashtable
        Friend _isReady As Boolean
        Friend _lastUpdated As DateTime
#End Region 'Printing Standard Options Instance

        Private disposedValue As Boolean

#Region "Constructors"
        ''' <summary>
        ''' _fonts, _cache and _outline are the only fields given objects here. The other fields
        ''' stay Nothing or at their defaults until other code fills them, and _isReady starts
        ''' False.
        ''' </summary>
        Public Sub New()
            _fonts = New clsFonts()
            _cache = New Hashtable
            _outline = New AddInModule.FileNames()
            _isReady = False
            disposedValue = False
        End Sub
#End Region

#Region "Printing Options On Dialog Page"
        Friend Property Orientation() As Integer
            Get
                Return mi_Orientation
            End Get
            Set(value As Integer)
                mi_Orientation = value
                ' The host value is addressed by a category key, a page key and an item name, all
                ' loaded from the resources. Every setter here uses the same category and item
                ' name and differs only in the page key. The field is set first, so if the host
                ' write throws, the getter already returns the new value.
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(15786)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Returns 2 without reading mi_PaperSize when the host lacks paper size support; Duplex,
        ''' Collate, Quality and Resolution follow the same pattern with their own flags.
        ''' </summary>
        Friend Property PaperSize() As Integer

            Get
                If AddInModule.HostFeatures.PaperSizeSupported = True Then
                    Return mi_PaperSize
                Else
                    Return 2
                End If
            End Get
            Set(value As Integer)
                mi_PaperSize = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(16018)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        Friend Property Duplex() As Integer

            Get
                If AddInModule.HostFeatures.DuplexSupported = True Then
                    Return mi_Duplex
                Else
                    Return 2
                End If
            End Get
            Set(value As Integer)
                ' Example: with DuplexSupported False, setting Duplex to 1 stores 1 and writes 1
                ' to the host, yet reading Duplex gives 2.
                mi_Duplex = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(15900)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        Friend Property Collate() As Integer

            Get
                If AddInModule.HostFeatures.CollateSupported = True Then
                    Return mi_Collate
                Else
                    Return 2
                End If
            End Get
            Set(value As Integer)
                mi_Collate = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(18809)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Scale, like Orientation, Density and Contrast, has no feature check and always returns
        ''' the stored field.
        ''' </summary>
        Friend Property Scale() As Integer
            Get
                Return mi_Scale
            End Get
            Set(value As Integer)
                mi_Scale = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(15619)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        Friend Property Quality() As Integer

            Get
                If AddInModule.HostFeatures.QualitySupported = True Then
                    Return mi_Quality
                Else
                    Return 2
                End If
            End Get
            Set(value As Integer)
                mi_Quality = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(15952)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        Friend Property Resolution() As Integer

            Get
                If AddInModule.HostFeatures.ResolutionSupported = True Then
                    Return mi_Resolution
                Else
                    Return 2
                End If
            End Get
            Set(value As Integer)
                mi_Resolution = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(30032)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        Friend Property Density() As Integer
            Get
                Return mi_Density
            End Get
            Set(value As Integer)
                mi_Density = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(15734)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

        Friend Property Contrast() As Integer
            Get
                Return mi_Contrast
            End Get
            Set(value As Integer)
                mi_Contrast = value
                AddInModule.HostApplication.Properties(ResourceLoader.Load_String_From_Text_File(15598), ResourceLoader.Load_String_From_Text_File(15686)).Item(ResourceLoader.Load_String_From_Text_File(15797)).Value = value
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Calls the Boolean overload with True, then stops the finalizer from running for this
        ''' object.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
