' One-way WPF value converter that formats a bound value into a text pattern loaded from
' resources. The shared Instance lets many bindings reuse one converter object. Converting back is
' not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace VScodePrint2015
Public Class LinesOutputValueConverter
    Implements IValueConverter

    ''' <summary>
    ''' A shared field, so bindings can refer to one static instance instead of creating a converter
    ''' each time.
    ''' </summary>
    Public Shared Instance As New LinesOutputValueConverter()

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object
        ' This public ConvertBack does not implement IValueConverter. Bindings call ConverterBack
        ' instead, which throws NotImplementedException.
        Throw New NotSupportedException(Support.ResourceLoader.kr(65855))
    End Function

    Private Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
    As Object Implements IValueConverter.Convert

        ' value fills the format text from kr(65894) in the invariant culture, whatever culture is passed.
        Return String.Format(CultureInfo.InvariantCulture,
                             Support.ResourceLoader.kr(65894),
                             value)
    End Function

    Private Function ConverterBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
    As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function


End Class
End Namespace
