' Shows an element only when the bound item is a Keynotes or Claus object whose keynoteText2 holds
' text. Every other case, null included, gives Collapsed. ConvertBack throws, so the binding must
' be one-way.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

Public Class mkRawDataToVizabilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rawDataObject As Object = value
        If rawDataObject IsNot Nothing Then
            ' GetType Is compares exact types, so an instance of a class derived from Keynotes or
            ' Claus does not match and falls to Collapsed.
            If rawDataObject.GetType Is GetType(NS_SpecData.Keynotes) Then
                Dim keynote As NS_SpecData.Keynotes = TryCast(rawDataObject, NS_SpecData.Keynotes)
                ' Null and empty text both collapse the element. A single space is not empty, so
                ' keynoteText2 set to " " stays Visible.
                If keynote.keynoteText2 IsNot Nothing Then
                    If keynote.keynoteText2 <> "" Then
                        Return Visibility.Visible
                    Else
                        Return Visibility.Collapsed
                    End If
                Else
                    Return Visibility.Collapsed
                End If
            ElseIf rawDataObject.GetType Is GetType(NS_SpecData.Claus) Then
                ' The exact type check above means TryCast cannot yield Nothing here.
                Dim clause As NS_SpecData.Claus = TryCast(rawDataObject, NS_SpecData.Claus)
                If clause.keynoteText2 IsNot Nothing Then
                    If clause.keynoteText2 <> "" Then
                        Return Visibility.Visible
                    Else
                        Return Visibility.Collapsed
                    End If
                Else
                    Return Visibility.Collapsed
                End If
            Else
                Return Visibility.Collapsed
            End If
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack is not needed for one-way binding; throw a NotImplementedException if called
        Throw New NotImplementedException()
    End Function
End Class
