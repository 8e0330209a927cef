Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Maps a Boolean to a brush. The parameter "DetailNote" selects a second pair of colours; any
''' other parameter, or none, uses the default pair.
''' </summary>
Public Class BooleanToColourConverter
    Implements IValueConverter

    ''' <summary>
    ''' Nothing converts to False. A value that cannot convert to Boolean throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Ensure the value is a boolean
        Dim boolValue As Boolean = CType(value, Boolean)

        ' Return color based on boolean value
        If boolValue Then
            If parameter IsNot Nothing AndAlso parameter.ToString() = "DetailNote" Then
                Return Brushes.DarkGray
            Else
                Return Brushes.Transparent
            End If

        Else
            If parameter IsNot Nothing AndAlso parameter.ToString() = "DetailNote" Then
                Return Brushes.Blue
            Else
                ' A new brush is built on every call. FontColorConverterSpecDetail uses the same
                ' colour for codes 6 and 7.
                Return New SolidColorBrush(ColorConverter.ConvertFromString("#FFFC973D"))
            End If
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
