Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Revit.DB

''' <summary>
''' View model of Frm_Audit (resource MyViewModelInstance): the document's element types and
''' materials without a keynote of the linked specification, and the specification's keynote tree,
''' both from kn_NextGenDoc. Uses no WPF.
''' </summary>
Public Class VM_Audit
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Bound views listen for PropertyChanged; each setter raises it with its own property name, so
    ''' a replaced collection is re-read.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub RaisedOnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Rows for element types and materials whose Keynote value is empty or is no live number of
    ''' the loaded specification; Load replaces the whole collection at once.
    ''' </summary>
    Private _ElementAssignments As New ObservableCollection(Of Audit_UnassignedElements)
    Property ElementAssignments As ObservableCollection(Of Audit_UnassignedElements)
        Get
            Return _ElementAssignments
        End Get
        Set(value As ObservableCollection(Of Audit_UnassignedElements))
            _ElementAssignments = value
            RaisedOnPropertyChanged("ElementAssignments")
        End Set
    End Property

    ''' <summary>
    ''' Top-level rows of the specification's keynote tree, rebuilt by BuildKeyNotes on each Load.
    ''' </summary>
    Private _KeyNotes As New ObservableCollection(Of AuditKeyNotes)
    Property KeyNotes As ObservableCollection(Of AuditKeyNotes)
        Get
            Return _KeyNotes
        End Get
        Set(value As ObservableCollection(Of AuditKeyNotes))
            _KeyNotes = value
            RaisedOnPropertyChanged("KeyNotes")
        End Set
    End Property

    ''' <summary>
    ''' Created by Frm_Audit.xaml: audits the active document.
    ''' </summary>
    Public Sub New()
        ' Reads the document from SharedUIApplication, so it must be set and have an open document
        ' before the form's XAML creates this view model.
        Me.New(SharedUIApplication.ActiveUIDocument.Document)
    End Sub

    Public Sub New(doc As Document)
        Load(doc)
    End Sub

    Public Sub Load(doc As Document)
        ' Only live numbers count: a value naming a deleted or "DuplicateWS" row is listed as
        ' unassigned. Second-line rows ("B1/1.") are live rows too, so such a value counts as
        ' assigned.
        Dim specKeys As New HashSet(Of String)
        For Each row As cl_kn_NextGenDoc In kn_NextGenDoc
            If Not row.KeynoteDeleted AndAlso row.KeynoteStatus <> "DuplicateWS" Then specKeys.Add(row.KeynoteNo)
        Next

        Dim rows As New ObservableCollection(Of Audit_UnassignedElements)
        ' The same element types and materials that the keynote updater triggers on.
        Dim elements As New FilteredElementCollector(doc)
        elements.WherePasses(New LogicalOrFilter(New ElementIsElementTypeFilter(), New ElementCategoryFilter(BuiltInCategory.OST_Materials)))
        For Each e As Element In elements
            Dim keynote As Parameter = e.LookupParameter("Keynote")
            ' Elements with no Keynote parameter cannot take a keynote and are not listed at all.
            If keynote Is Nothing Then Continue For
            Dim value As String = If(keynote.AsString(), "")
            ' An empty value is always listed. Example: "B1/1" in specKeys is skipped, while "OLD"
            ' is listed with ExistingKeynote "OLD".
            If value <> "" AndAlso specKeys.Contains(value) Then Continue For

            rows.Add(New Audit_UnassignedElements With {.ElementID = e.Id.Value.ToString, .ElementName = e.Name,
                                                        .ElementCategory = If(e.Category Is Nothing, "", e.Category.Name),
                                                        .ExistingKeynote = value, .Owner = OwnerOf(doc, e)})
        Next
        ElementAssignments = rows
        KeyNotes = BuildKeyNotes()
    End Sub

    ''' <summary>
    ''' The owner rule of ExtEvent_ReloadSpec.GetElementsWithSchema: this user unless another user
    ''' owns the element.
    ''' </summary>
    Private Shared Function OwnerOf(doc As Document, e As Element) As String
        ' GetCheckoutStatus writes the owner's name into ownerName through its ByRef argument.
        Dim ownerName As String = ""
        ' Without worksharing every element belongs to the current user.
        If doc.IsWorkshared = False Then Return doc.Application.Username
        Try
            ' Any status but OwnedByOtherUser is reported as this user; for another owner
            ' ownerName keeps the name the call wrote.
            If WorksharingUtils.GetCheckoutStatus(doc, e.Id, ownerName) <> CheckoutStatus.OwnedByOtherUser Then
                ownerName = doc.Application.Username
            End If
        Catch ex As Exception
        End Try
        Return ownerName
    End Function

    ''' <summary>
    ''' The live kn_NextGenDoc rows as a tree: "Root" rows at the top, the others under their parent.
    ''' </summary>
    Private Shared Function BuildKeyNotes() As ObservableCollection(Of AuditKeyNotes)
        Dim top As New ObservableCollection(Of AuditKeyNotes)
        ' Keyed by KeynoteNo; a repeated number maps to the last row's node.
        Dim byNo As New Dictionary(Of String, AuditKeyNotes)
        Dim live = kn_NextGenDoc.Where(Function(r) Not r.KeynoteDeleted AndAlso r.KeynoteStatus <> "DuplicateWS").ToList
        For Each row In live
            byNo(row.KeynoteNo) = New AuditKeyNotes With {.KeyNoteNo = row.KeynoteNo, .KeyNoteText = row.KeynoteText}
        Next
        ' Linking happens in a second pass, once every node exists, so a child listed before its
        ' parent still finds it. A row whose parent is not live is left out, and so is everything
        ' under it.
        For Each row In live
            If row.KeynoteParant = "Root" Then
                top.Add(byNo(row.KeynoteNo))
            ElseIf byNo.ContainsKey(row.KeynoteParant) Then
                byNo(row.KeynoteParant).SubNodes.Add(byNo(row.KeynoteNo))
            End If
        Next
        Return top
    End Function

End Class
