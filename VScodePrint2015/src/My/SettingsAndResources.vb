' Gives typed access to the application's stored settings and its embedded bitmap resources, and
' defines a small holder of three integers. MySettings creates one synchronized shared instance
' when the type initializes, and both MySettings.Default and SettingsAccess.Settings return that
' same object, so every caller shares its values. ImageResources builds its ResourceManager on
' first use. Every bitmap getter then looks up its own named entry through that manager, using the
' culture held in Culture, so setting Culture before reading a bitmap changes which localized
' entry is found. clsResetLineNumberMember has no behavior and only carries data between other
' parts of the program.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Globalization

Namespace My
Partial Friend Class MyApplication
End Class
End Namespace
Namespace My
<EditorBrowsable(EditorBrowsableState.Advanced), GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0")>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' ApplicationSettingsBase.Synchronized wraps the new instance so that property reads and
    ''' writes from different threads are serialized. The wrapper, not the raw instance, is what all
    ''' callers get.
    ''' </summary>
    Private Shared defaultInstance As Global.My.MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Global.My.MySettings), Global.My.MySettings)

    ''' <summary>
    ''' Returns the one shared wrapper, so a value assigned through it is visible to every other
    ''' reader in the process.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As Global.My.MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' User-scoped, so a new placement can be assigned here and Save writes it back for the
    ''' user.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute(""), _
     Global.System.Configuration.UserScopedSettingAttribute()> _
    Public Property SolutionExplorerWindowPlacement() As Global.Support.SolutionExplorerWindow.WINDOWPLACEMENT
        Get
            ' The indexer key must match the setting's name exactly. An unknown key makes the
            ' settings base throw SettingsPropertyNotFoundException, so renaming the property
            ' without also changing this string breaks the lookup.
            Return CType(Me("SolutionExplorerWindowPlacement"),Global.Support.SolutionExplorerWindow.WINDOWPLACEMENT)
        End Get
        Set(value As Global.Support.SolutionExplorerWindow.WINDOWPLACEMENT)
            ' The value only changes in memory at this point. Both keys in this property must stay
            ' identical, or the setter and getter would address different settings.
            Me("SolutionExplorerWindowPlacement") = value
        End Set
    End Property

    ''' <summary>
    ''' Application-scoped settings are read-only at run time, so there is no setter. Unlike the
    ''' user-scoped placement above, this value can't be changed and saved by the program.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute(""), _
     Global.System.Configuration.ApplicationScopedSettingAttribute()> _
    Public ReadOnly Property PreviewWindowPlacement() As String
        Get
            Return CType(Me("PreviewWindowPlacement"),String)
        End Get
    End Property
End Class
End Namespace
Namespace Support
''' <summary>
''' HideModuleName lets callers write Settings directly instead of SettingsAccess.Settings.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module SettingsAccess

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.My.MySettings
        Get
            ' Hands back the same object as MySettings.Default, so changes made through either
            ' path are seen through the other.
            Return Global.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
Namespace Support
''' <summary>
''' Each bitmap property in this module reads from one shared ResourceManager. None of them caches
''' the image it returns.
''' </summary>
<HideModuleName()>  _
<GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>  _
<DebuggerNonUserCode()>  _
Friend Module ImageResources
    ''' <summary>
    ''' Stays Nothing until ResourceManager is first read.
    ''' </summary>
    Private resourceMan As Global.System.Resources.ResourceManager
    ''' <summary>
    ''' Nothing by default. ResourceManager.GetObject treats a Nothing culture as the current UI
    ''' culture, so lookups follow the thread's UI culture until Culture is set.
    ''' </summary>
    Private resourceCulture As CultureInfo
    <EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' Lazy creation: the manager is built on the first access only, and later reads reuse
            ' the stored instance.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The base name must match the embedded resource set in this assembly. If it
                ' doesn't, GetObject throws MissingManifestResourceException at the first lookup
                ' rather than here.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("VScodePrint2015.Resources", GetType(ImageResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    <EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Friend Property Culture() As CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As CultureInfo)
            resourceCulture = value
        End Set
    End Property
    ''' <summary>
    ''' All getters follow this pattern. GetObject returns Nothing when no entry has that name, and
    ''' CType then yields Nothing. An entry that isn't a Bitmap throws InvalidCastException at the
    ''' cast.
    ''' </summary>
    Friend ReadOnly Property Cart() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Cart", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property close() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("close", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property help() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("help", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property maximize() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("maximize", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' Each size is a separate resource entry. Nothing here scales one image to produce another
    ''' size, so a new size needs its own entry and getter.
    ''' </summary>
    Friend ReadOnly Property pdf_32x32() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pdf_32x32", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property pdf_48x48() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pdf_48x48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property pdf_64x64() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pdf_64x64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property pdf_72x72() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pdf_72x72", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property pdf_96x96() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pdf_96x96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' Like pdf, the Print family has five entries, from 32x32 to 96x96, each fetched by its own
    ''' exact key.
    ''' </summary>
    Friend ReadOnly Property Print_32x32() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Print_32x32", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property Print_48x48() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Print_48x48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property Print_64x64() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Print_64x64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property Print_72x72() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Print_72x72", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property Print_96x96() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Print_96x96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' This family starts at 48x48; there is no 32x32 getter for it here.
    ''' </summary>
    Friend ReadOnly Property PrintPreview_48x48() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("PrintPreview_48x48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property PrintPreview_64x64() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("PrintPreview_64x64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property PrintPreview_72x72() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("PrintPreview_72x72", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property PrintPreview_96x96() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("PrintPreview_96x96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' "Reload" is a separate key from the sized reload entries below. It is looked up on its own
    ''' and isn't one of the size variants.
    ''' </summary>
    Friend ReadOnly Property Reload() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Reload", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property reload_32x32() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("reload_32x32", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property reload_48x48() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("reload_48x48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property reload_64x64() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("reload_64x64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property reload_72x72() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("reload_72x72", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property reload_96x96() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("reload_96x96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property restore_32x32() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("restore_32x32", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property restore_48x48() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("restore_48x48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property restore_64x64() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("restore_64x64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' This key starts with a capital R, unlike its neighbours. ResourceManager lookups are
    ''' case-sensitive unless IgnoreCase is set, so the string must match the entry's exact case.
    ''' </summary>
    Friend ReadOnly Property Restore_72x72() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Restore_72x72", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property restore_96x96() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("restore_96x96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' The save family again has five sizes, each looked up by its own key.
    ''' </summary>
    Friend ReadOnly Property save_32x32() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("save_32x32", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property save_48x48() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("save_48x48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property save_64x64() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("save_64x64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    Friend ReadOnly Property save_72x72() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("save_72x72", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    ''' <summary>
    ''' Last size variant. Adding an image means adding an entry to the resource set and a getter
    ''' with the same key string.
    ''' </summary>
    Friend ReadOnly Property save_96x96() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("save_96x96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
End Module
End Namespace
Namespace VScodePrint2015
''' <summary>
''' Plain data holder with no methods or constructor logic. Its Friend fields are read and written
''' directly by other code in the assembly, and a new instance starts with all three at zero.
''' </summary>
Public Class clsResetLineNumberMember
    Friend m_StartLine As Integer
    Friend m_StartLineNumber As Integer
    Friend m_OffsetLineNumbers As Integer
End Class
End Namespace
