' Picks an image for a WPF binding from a Boolean value and a string ConverterParameter. The
' parameter selects one of four image pairs: Collapse, Expand, Link or LinkHover. The Boolean then
' chooses which file of that pair is loaded from an absolute path on disk. ConvertBack throws, so
' only one-way bindings can use this converter.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Public Class BooleanToImageConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Ensure the value is a boolean
        Dim boolValue As Boolean = CType(value, Boolean)
        ' This stays unassigned when the parameter matches none of the four names, so Convert then
        ' returns Nothing and the target shows no image.
        Dim imageName As Object

        ' Return type based on boolean value
        If boolValue Then
            ' With True, Collapse maps to the plus image and Expand to the minus image, while Link
            ' and LinkHover get the grey and active link icons.
            If parameter IsNot Nothing AndAlso parameter.ToString() = "Collapse" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandPlus.png", UriKind.RelativeOrAbsolute))
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Expand" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandMinus.png", UriKind.RelativeOrAbsolute))
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Link" Then
                    imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-link-grey.png", UriKind.RelativeOrAbsolute))
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "LinkHover" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-link-active.png", UriKind.RelativeOrAbsolute))
            Else
            End If
          
        Else
            ' With False, the same names pick the C-suffixed plus and minus files and the unlink
            ' icons. For example, False with Link loads mk-icon-unlink-grey.png.
            If parameter IsNot Nothing AndAlso parameter.ToString() = "Collapse" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandPlusC.png", UriKind.RelativeOrAbsolute))
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Expand" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandMinusC.png", UriKind.RelativeOrAbsolute))
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "Link" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-unlink-grey.png", UriKind.RelativeOrAbsolute))
            ElseIf parameter IsNot Nothing AndAlso parameter.ToString() = "LinkHover" Then
                imageName = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-unlink-active.png", UriKind.RelativeOrAbsolute))
            Else
            End If
        End If
        Return imageName
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
