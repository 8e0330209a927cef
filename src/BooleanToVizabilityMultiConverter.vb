Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

''' <summary>
''' Shows the target only when both bound values are True.
''' </summary>
Public Class BooleanToVizabilityMultiConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Anything other than exactly two Boolean values gives Collapsed. That includes Nothing and an
    ''' unset binding value.
    ''' </summary>
    Private Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Ensure the values array is not null and holds exactly two booleans
        If values Is Nothing OrElse values.Length <> 2 OrElse Not (TypeOf values(0) Is Boolean) OrElse Not (TypeOf values(1) Is Boolean) Then
            Return Visibility.Collapsed
        End If

        Dim condition1 As Boolean = CType(values(0), Boolean)
        Dim condition2 As Boolean = CType(values(1), Boolean)

        ' Return the appropriate visibility based on the conditions
        If condition1 AndAlso condition2 Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
