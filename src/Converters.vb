' Holds WPF value converters that turn bound data into what the views show: tree expander images,
' a status-bar font brush, filter button icons, case-format labels, and tooltip visibility and
' text. None of the converters keeps fields. Each works only on the value or values and parameter
' the binding passes in. The one exception is the tooltip text converter, which also reads the
' shared user history through SharedVM to turn a GUID into a name. Images load from fixed absolute
' file paths, so they appear only where those files exist. Every ConvertBack except the one in
' SelectedItemsConverter throws, so those converters suit one-way bindings only.
#Region "Imports"


Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media.Effects
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Collections.ObjectModel

#End Region

''' <summary>
''' Picks the expander glyph for a tree node. The binding parameter chooses between plus and minus,
''' and the node's UpToDate flag chooses between the plain file names and the ones ending in C.
''' </summary>
Public Class NodeToImageConverter
    Implements IValueConverter

#Region "Method"

    'Convert bound value before propagating it to the target.
    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Stays Nothing unless one of the four branches below assigns it, so an unrecognised
        ' parameter or any exception returns no image.
        Dim ImageSource As ImageSource

        Try
            ' The value must be a Syncfusion TreeViewNode whose Content is a NodeData_SpecDetail;
            ' any other shape throws here, and the empty Catch leaves ImageSource unset.
            Dim IsUpToDate As Boolean = CType(CType(value, Syncfusion.UI.Xaml.TreeView.Engine.TreeViewNode).Content, NodeData_SpecDetail).UpToDate
            'Get source file based on UpToDate
            If IsUpToDate = True Then
                ' The parameter Collapse selects the plus image and Expand selects the minus
                ' image; the string comparison is exact and case-sensitive.
                If Not parameter Is Nothing AndAlso parameter.ToString = "Collapse" Then
                    ImageSource = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandPlus.png", UriKind.RelativeOrAbsolute))
                ElseIf Not parameter Is Nothing AndAlso parameter.ToString = "Expand" Then
                    ImageSource = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandMinus.png", UriKind.RelativeOrAbsolute))
                End If
            Else
                ' Nodes that are not up to date get the same plus/minus pair, using the file names
                ' with the C suffix.
                If Not parameter Is Nothing AndAlso parameter.ToString = "Collapse" Then
                    ImageSource = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandPlusC.png", UriKind.RelativeOrAbsolute))
                ElseIf Not parameter Is Nothing AndAlso parameter.ToString = "Expand" Then
                    ImageSource = New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\ExpandMinusC.png", UriKind.RelativeOrAbsolute))
                End If
            End If
        Catch ex As Exception
        End Try
        Return ImageSource
    End Function

    'Convert bound value before propagating it from target to source.
    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region

End Class


''' <summary>
''' Chooses a status-bar font brush from a MultiBinding of two Booleans, read in the order isLocal
''' then isLoggedIn.
''' </summary>
Public Class StatusBarColorConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Although Private, WPF still calls it through the IMultiValueConverter interface it
    ''' implements.
    ''' </summary>
    Private Function Convert(values As Object(), targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Any other count or type, such as DependencyProperty.UnsetValue while a binding is still
        ' resolving, takes the black brush at the bottom.
        If (values IsNot Nothing AndAlso values.Length = 2 AndAlso TypeOf values(0) Is Boolean AndAlso TypeOf values(1) Is Boolean) Then
            Dim isLocal As Boolean = CBool(values(0))
            Dim isLoggedIn As Boolean = CBool(values(1))
            '1 = logged in to selected profile

            If (parameter IsNot Nothing AndAlso parameter.ToString = "Font") Then
                ' Example: isLoggedIn True with isLocal True gives LightGray; isLoggedIn True with
                ' isLocal False gives Black; isLoggedIn False gives Black whatever isLocal is.
                If isLoggedIn Then
                    If isLocal Then
                        Return New SolidColorBrush(Colors.LightGray)
                    Else
                        Return New SolidColorBrush(Colors.Black)
                    End If

                Else
                    Return New SolidColorBrush(Colors.Black)

                End If
            Else
            End If
        Else
            Return New SolidColorBrush(Colors.Black)
        End If
    End Function

    Public Function ConvertBack(value As Object, targetTypes As Type(), parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class

''' <summary>
''' Maps a filter name to a button icon. Any non-null parameter selects the active variant and a
''' null parameter the grey one; the parameter's own value is never read.
''' </summary>
Public Class StringToImageConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Assigning Object to String relies on late-bound conversion. A null value stays Nothing,
        ' matches none of the names and gets the element icon.
        Dim filter As String = value

        If Not parameter Is Nothing Then
            If filter = "Element" Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-element-active.png", UriKind.RelativeOrAbsolute))
            ElseIf filter = "Material" Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-material-active.png", UriKind.RelativeOrAbsolute))
            ElseIf filter = "User" Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-user-active.png", UriKind.RelativeOrAbsolute))
            Else
                ' Unrecognised filter names fall back to the element icon, in both the active and
                ' grey branches.
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-element-active.png", UriKind.RelativeOrAbsolute))
            End If
        Else
            If filter = "Element" Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-element-grey.png", UriKind.RelativeOrAbsolute))
            ElseIf filter = "Material" Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-material-grey.png", UriKind.RelativeOrAbsolute))
            ElseIf filter = "User" Then
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-user-grey.png", UriKind.RelativeOrAbsolute))
            Else
                Return New BitmapImage(New Uri("C:\Program Files\Dortedex\MasterKeyV4\2026\Images\btnImages\mk-icon-element-grey.png", UriKind.RelativeOrAbsolute))
            End If
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' Converts between the selection a control exposes and an ObservableCollection(Of WorkSection),
''' and can be written inline in a binding because it is also a markup extension.
''' </summary>
Public Class SelectedItemsConverter
    Inherits MarkupExtension
    Implements IValueConverter
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' Returning the instance lets XAML use the converter directly in a Converter markup
        ' expression without declaring it as a resource.
        Return Me
    End Function
    Private Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing Then
            ' Copies the items into a new list, so the target gets a snapshot that does not follow
            ' later changes to the source. The cast needs a collection of reference types, because
            ' covariance does not apply to value-type collections.
            Return New List(Of Object)(DirectCast(value, IEnumerable(Of Object)))
        End If
        Return Nothing
    End Function
    Private Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Built fresh on each call, so the source receives a new collection rather than an update
        ' to its existing one.
        Dim _selectedItems As New ObservableCollection(Of WorkSection)()
        ' The value must be a List(Of Object) or Nothing. Nothing yields an empty collection, and
        ' any element that is not a WorkSection throws InvalidCastException in the loop below.
        Dim items As List(Of Object) = DirectCast(value, List(Of Object))
        If items IsNot Nothing Then
            For Each o As Object In items
                _selectedItems.Add(DirectCast(o, WorkSection))
            Next
        End If
        Return _selectedItems
    End Function
End Class

''' <summary>
''' Turns a stored case-format code from "1" to "5" into a display label. Code 1 returns As Typed
''' directly, while codes 2 to 5 and unknown codes pass a fixed description through
''' formatCaseString.
''' </summary>
Public Class StringToStringConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim filter As String = value
        If filter IsNot Nothing Then
            ' Matches are exact string comparisons, so values such as "01" or " 2" take the final
            ' Else branch.
            If filter = "1" Then
                Return ("As Typed")
            ElseIf filter = "2" Then
                Return (formatCaseString("camel case"))
            ElseIf filter = "3" Then
                Return (formatCaseString("upper case"))
            ElseIf filter = "4" Then
                Return (formatCaseString("lower case"))
            ElseIf filter = "5" Then
                Return (formatCaseString("sentence case"))
            Else
                Return (formatCaseString("unknowen"))
            End If
        Else
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' Decides whether a tooltip part shows, based on the node's type and on the parameter naming what
''' to check.
''' </summary>
Public Class ToolTipVizabiltyConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim tempNode As Object
        tempNode = value
        ' Only the parameter value keynoteText2 triggers a content check. Any other parameter, or
        ' none, leaves the supported node types Visible.
        Dim validationCheck As String = parameter

        If Not tempNode Is Nothing Then
            ' GetType compares exact runtime types, so a class derived from Keynotes, Claus or
            ' Keynotes_Custom matches none of these branches and is collapsed.
            If tempNode.GetType = GetType(NS_SpecData.Keynotes) Then
                Dim tempKN As NS_SpecData.Keynotes
                tempKN = tempNode
                If validationCheck = "keynoteText2" Then
                    ' Nothing and an empty string both collapse; text made only of spaces still
                    ' counts as content and shows.
                    If tempKN.keynoteText2 Is Nothing Then
                        Return Visibility.Collapsed
                    ElseIf tempKN.keynoteText2 = "" Then
                        Return Visibility.Collapsed
                    Else
                        Return Visibility.Visible
                    End If
                Else
                    Return Visibility.Visible

                End If
            ElseIf tempNode.GetType = GetType(NS_SpecData.Claus) Then
                Dim tempClaus As NS_SpecData.Claus
                tempClaus = tempNode
                If validationCheck = "keynoteText2" Then
                    If tempClaus.keynoteText2 Is Nothing Then
                        Return Visibility.Collapsed
                    ElseIf tempClaus.keynoteText2 = "" Then
                        Return Visibility.Collapsed
                    Else
                        Return Visibility.Visible
                    End If
                Else
                    Return Visibility.Visible

                End If

            ElseIf tempNode.GetType = GetType(NS_SpecData.Keynotes_Custom) Then
                Dim tempKn_Custom As NS_SpecData.Keynotes_Custom
                tempKn_Custom = tempNode
                ' For Keynotes_Custom, the keynoteText2 check collapses without looking at the
                ' object's contents.
                If validationCheck = "keynoteText2" Then
                    Return Visibility.Collapsed
                Else
                    Return Visibility.Visible
                End If
            Else
                ' Any other node type collapses regardless of the parameter, and so does a null
                ' value (below).
                Return Visibility.Collapsed
            End If
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class


''' <summary>
''' Builds tooltip text in the form name, a dash, then the last-updated date for keynotes. It
''' resolves the updater's GUID against the user history held in SharedVM.
''' </summary>
Public Class ToolTipTextConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim tempNode As Object
        tempNode = value

        If Not tempNode Is Nothing Then
            If tempNode.GetType = GetType(NS_SpecData.Keynotes) Then
                Dim tempKN As NS_SpecData.Keynotes
                tempKN = tempNode
                Dim userName As String = ""
                ' A linear scan where the first entry whose peopleGUID equals the updater's GUID
                ' wins. With no match, userName stays empty.
                For Each UH As NS_SpecData.UserHistory In SharedVM.SpecDataRoot.data.specData.specification.userHistory
                    If UH.peopleGUID = tempKN.peopleGUID_UpdatedBy Then
                        userName = UH.peopleName
                        Exit For
                    End If
                Next

                ' Example: a match whose peopleName is N gives "N - " followed by the date, and no
                ' match gives " - " followed by the date. ToString formats the date with the
                ' current thread culture, not with the culture argument.
                Return userName & " - " & tempKN.dateLastUpdated.ToString
            ElseIf tempNode.GetType = GetType(NS_SpecData.Keynotes_Custom) Then
                Dim tempKN_Custom As NS_SpecData.Keynotes_Custom
                tempKN_Custom = tempNode
                Dim userName As String = ""
                ' The same lookup for custom keynotes, keyed on the _Custom GUID and date fields
                ' instead.
                For Each UH As NS_SpecData.UserHistory In SharedVM.SpecDataRoot.data.specData.specification.userHistory
                    If UH.peopleGUID = tempKN_Custom.peopleGUID_UpdatedBy_Custom Then
                        userName = UH.peopleName
                        Exit For
                    End If
                Next

                Return userName & " - " & tempKN_Custom.dateLastUpdated_Custom.ToString
            Else
                ' Other node types, and a null value (below), give empty tooltip text.
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
