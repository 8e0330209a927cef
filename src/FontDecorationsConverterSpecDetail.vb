Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Maps the same integer code to text decorations.
''' </summary>
Public Class FontDecorationsConverterSpecDetail
    Implements IValueConverter

    ''' <summary>
    ''' Code 4 underlines, and codes 5 and 7 strike through. Every other code returns Nothing, which
    ''' leaves the text undecorated. Nothing converts to 0.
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
        If intValue = 4 Then : Return TextDecorations.Underline 'Code Replacement
        ElseIf intValue = 5 Then : Return TextDecorations.Strikethrough 'Code Deleted
        ElseIf intValue = 7 Then : Return TextDecorations.Strikethrough 'Excluded
        Else : Return Nothing
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
