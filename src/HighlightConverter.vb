Imports System.Globalization
Imports System.Windows.Data

Public Class HighlightConverter
    Implements IValueConverter

    ''' <summary>
    ''' There is no Return statement, so every binding through this converter receives Nothing.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
