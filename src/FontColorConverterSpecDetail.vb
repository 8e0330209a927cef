Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Maps an integer code to the brush used for the text.
''' </summary>
Public Class FontColorConverterSpecDetail
    Implements IValueConverter

    ''' <summary>
    ''' Nothing converts to 0. Codes 3 and 4 give blue, 5 gives dark grey, and 6 and 7 give the same
    ''' colour as BooleanToColourConverter's False default. Codes 0 to 2 and any other value give
    ''' black.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Ensure the value is an integer
        Dim intValue As Integer = CType(value, Integer) 'DetailNote

        ' Codes
        ' 0 = Master Lib (Text = Black, Excel = Blue)
        ' 1 = Project Lib (Text = Black, Excel = Blue)
        ' 2 = Current Project (Text = Black, Excel = Black)
        ' 3 = Revit Detail Note (Text = Blue, Excel = Blue)


        ' Return type based on the code
        If intValue = 3 Then : Return Brushes.Blue
        ElseIf intValue = 4 Then : Return Brushes.Blue
        ElseIf intValue = 5 Then : Return Brushes.DarkGray
        ElseIf intValue = 6 Then : Return New SolidColorBrush(ColorConverter.ConvertFromString("#FFFC973D"))
        ElseIf intValue = 7 Then : Return New SolidColorBrush(ColorConverter.ConvertFromString("#FFFC973D"))
        Else : Return Brushes.Black
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
