Imports System.Diagnostics
Imports System.Reflection
Imports EnvDTE
Imports Support

Namespace VScodePrint2015
Public NotInheritable Class DebugHelper
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Marked DEBUG-conditional, so calls to this method are compiled away in builds without the
    ''' DEBUG symbol.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Shared Sub IdentifyInternalObjectTypes(ByVal item As UIHierarchyItem)
        If (item Is Nothing) Then
            Debug.WriteLine(ResourceLoader.kr(35571))
            Return
        End If
        If (item.[Object] Is Nothing) Then
            Debug.WriteLine(ResourceLoader.kr(35606))
            Return
        End If
        ' Every assembly loaded in the domain is scanned, so one item can print several type
        ' names. Dynamic assemblies list no exported types and are passed over.
        Dim assemblies = AppDomain.CurrentDomain.GetAssemblies()
        For i = 0 To assemblies.Length - 1
            If Not assemblies(i).IsDynamic Then IdentifyInternalObjectTypes(item, assemblies(i))
        Next
    End Sub
    <Conditional("DEBUG")>
    Public Shared Sub IdentifyInternalObjectTypes(ByVal item As UIHierarchyItem, ByVal assemblyToCheck As [Assembly])
        Dim types = assemblyToCheck.GetExportedTypes
        For i = 0 To types.Length - 1

            ' Matches base classes and interfaces too, not only the exact runtime type.
            If types(i).IsInstanceOfType(item.[Object]) Then
                Debug.WriteLine(types(i).FullName)
            End If
        Next
    End Sub
End Class
End Namespace
