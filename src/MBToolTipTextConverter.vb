' Supplies tooltip header and body strings for a WPF binding from a Boolean sync flag. The
' ConverterParameter chooses which part of the tooltip is wanted.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

Public Class MBToolTipTextConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing converts to False, so an unset source gets the out-of-sync text.
        Dim boolValue As Boolean = CType(value, Boolean)

        If boolValue Then
            If parameter IsNot Nothing AndAlso parameter.ToString() = "Header" Then
                Return "Syncronised"
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Body" Then
                Return "MasterKey and Revit are in sync"
            End If
        Else
            If parameter IsNot Nothing AndAlso parameter.ToString() = "Header" Then
                Return "Un-Syncronised"
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Body" Then
                Return "MasterKey and Revit are out of sync as indicated by the orange expanders.  Click on the Refresh Icon to resyncronise MasterKey with Revit."
            End If
        End If

        ' This is reached in either branch when the parameter is missing or is neither Header nor
        ' Body. The tooltip then gets an empty string rather than Nothing.
        Return ""

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
