Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Italicises only code 4. Every other integer, and Nothing converted to 0, gives Normal.
''' </summary>
Public Class FontStyleConverterSpecDetail
    Implements IValueConverter

    ''' <summary>
    ''' FontDecorationsConverterSpecDetail underlines the same code 4, so those rows are both italic
    ''' and underlined.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Ensure the value is an integer
        Dim intValue As Integer = CType(value, Integer)

        ' Codes
        ' 0 = Master Lib (Text = Black, Excel = Blue)
        ' 1 = Project Lib (Text = Black, Excel = Blue)
        ' 2 = Current Project (Text = Black, Excel = Black)
        ' 3 = Revit Detail Note (Text = Blue, Excel = Blue)


        ' Return type based on the code
        If intValue = 4 Then : Return FontStyles.Italic 'Code Replacement
        Else : Return FontStyles.Normal
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
