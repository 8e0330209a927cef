Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Bolds codes 0 and 1, the same codes FontSizeConverter enlarges, so those rows are both bold and
''' larger.
''' </summary>
Public Class FontWeightConverter
    Implements IValueConverter

    ''' <summary>
    ''' Nothing converts to 0 and so is bold. Every other code gives Regular.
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
            Return FontWeights.Bold
        Else : Return FontWeights.Regular
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
