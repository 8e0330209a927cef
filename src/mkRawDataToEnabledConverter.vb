' A WPF value converter whose Convert returns Nothing for every input, because its result local is
' never assigned, whatever value is bound. Its ConvertBack throws on any call, so a binding using
' it must be one-way.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

Public Class mkRawDataToEnabledConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim objectType As Object
        Dim rawDataObject As Object = value
        Return objectType
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
