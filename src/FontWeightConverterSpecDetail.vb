Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Only code 2 gives DemiBold. Code 1 has its own branch but returns Regular, the same as every
''' other code.
''' </summary>
Public Class FontWeightConverterSpecDetail
    Implements IValueConverter

    ''' <summary>
    ''' Nothing converts to 0 and gives Regular. The branches test only codes 1 and 2.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Ensure the value is an integer
        Dim intValue As Integer = CType(value, Integer)

        ' Codes
        ' 0 = Master Lib (Text = Black, Excel = Blue)
        ' 1 = Project Lib (Text = Black, Excel = Blue)
        ' 2 = Developer Only (Text = Black, Excel = Black)
        ' 3 = Developer Revit Detail Note (Text = Blue, Excel = Blue)


        ' Return type based on the code
        If intValue = 1 Then : Return FontWeights.Regular 'Revit Detail Note
        ElseIf intValue = 2 Then : Return FontWeights.DemiBold ' Excluded
        Else : Return FontWeights.Regular
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
