' Turns a Boolean into a WPF Visibility, and an optional string ConverterParameter changes the
' result for specific names. ConvertBack throws, so only one-way bindings are supported.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

Public Class BooleanToVizabilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Check if the value is null
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If

        ' Compare the value directly with true (Boolean)
        If value = True Then
            If parameter IsNot Nothing AndAlso parameter.ToString() = "Invert" Then
                Return Visibility.Collapsed
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Reinstate" Then
                Return Visibility.Visible
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "SpecSearch" Then
                Return Visibility.Visible
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "SpecDetailSearch" Then
                Return Visibility.Visible
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Cloud" Then
                Return Visibility.Visible
            Else
                Return Visibility.Visible
            End If

        Else
            ' With False, Invert shows the element, and SpecSearch and SpecDetailSearch return
            ' Hidden so the element keeps its layout space. Reinstate, Cloud and anything else
            ' fall to Collapsed.
            If parameter IsNot Nothing AndAlso parameter.ToString() = "Invert" Then
                Return Visibility.Visible
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "SpecSearch" Then
                Return Visibility.Hidden
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "SpecDetailSearch" Then
                Return Visibility.Hidden
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Cloud" Then
                Return Visibility.Collapsed
            Else
                Return Visibility.Collapsed
            End If

        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
