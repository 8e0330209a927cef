' Chooses one of two icons for a WPF binding from an integer code. It picks a grey or active
' variant by whether a ConverterParameter is given. ConvertBack throws, so only one-way bindings
' can use this converter.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Public Class IntToImageConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Ensure the value is an Integer
        Dim intValue As Integer = CType(value, Integer)

        ' Return image based on integer value
        If parameter Is Nothing Then
            ' Only 0 gives the text icon, and every other value, negative ones included, gives the
            ' other icon. A null value converts to 0, so it shows the text icon.
            If intValue = 0 Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-text-grey.png", UriKind.RelativeOrAbsolute))
            Else
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-excel-grey.png", UriKind.RelativeOrAbsolute))
            End If
        Else
            If intValue = 0 Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-text-active.png", UriKind.RelativeOrAbsolute))
            Else
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-excel-active.png", UriKind.RelativeOrAbsolute))
            End If
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
