Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Gives a larger font to codes 0 and 1.
''' </summary>
Public Class FontSizeConverter
    Implements IValueConverter

    ''' <summary>
    ''' Codes 0 and 1 return 16 and every other code returns 14. Nothing converts to 0, so it also
    ''' gets 16. The result is a boxed Double, the type of a font size.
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
        If intValue = 0 Or intValue = 1 Then
            Return 16.0
        Else : Return 14.0
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
