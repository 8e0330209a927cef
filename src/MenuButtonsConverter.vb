Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media.Imaging

''' <summary>
''' Multi-binding converter that returns a button image chosen by the parameter, Reload or Settings.
''' </summary>
Public Class MenuButtonsConverter

    Implements IMultiValueConverter

    Private Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Ensure the values array is not null and holds exactly two booleans
        Dim imageName As Object
        ' Input that is not exactly two Booleans gives no image.
        If values Is Nothing OrElse values.Length <> 2 OrElse Not (TypeOf values(0) Is Boolean) OrElse Not (TypeOf values(1) Is Boolean) Then
            Return Nothing
        End If

        Dim condition1 As Boolean = CType(values(0), Boolean)
        Dim condition2 As Boolean = CType(values(1), Boolean)

        ' Return the button image based on the parameter
        If parameter IsNot Nothing AndAlso parameter.ToString() = "Reload" Then
            ' Each call builds a new BitmapImage from an absolute file path on the user's machine.
            imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-reload-grey.png", UriKind.RelativeOrAbsolute))

        ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Settings" Then
            imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-tools-grey.png", UriKind.RelativeOrAbsolute))
        Else
        End If
        ' Returns Nothing when the parameter is missing or names neither button.
        Return imageName

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
