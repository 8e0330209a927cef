' Code-behind for a WPF audit window that reassigns keynotes to Revit elements. Double-tapping a
' keynote node in the tree copies its number to each selected grid row owned by the current user
' and marks that row Modified. The apply button writes each modified row's new keynote into the
' element's Keynote parameter and removes the row from the grid. Both handlers reach VM_Audit
' through the "MyViewModelInstance" resource, and the apply handler edits the collection behind
' the grid's DataContext.
Imports System.Windows.Controls
Imports Autodesk.Revit.DB
Imports Syncfusion.UI.Xaml.TreeView

Public Class Frm_Audit
    ''' <summary>
    ''' The Revit document whose elements are edited; it is set only by the constructor.
    ''' </summary>
    Private _doc As Document

    Public Sub New(doc As Document)
        InitializeComponent()
        _doc = doc
    End Sub

    Private Sub treeView_ItemDoubleTapped(sender As Object, e As ItemDoubleTappedEventArgs)
        Try
            ' Access the ViewModel
            Dim viewModel As Object = Me.FindResource("MyViewModelInstance")
            If viewModel IsNot Nothing Then
                Dim auditViewModel As VM_Audit = TryCast(viewModel, VM_Audit)
                If auditViewModel IsNot Nothing Then
                    ' Access selected items from the SfDataGrid

                    If TypeOf e.Node.Content Is AuditKeyNotes Then
                        Dim kn As AuditKeyNotes = e.Node.Content
                        For Each item As Audit_UnassignedElements In Me.dataGrid.SelectedItems
                            ' Rows whose Owner differs from the current Revit username keep their
                            ' value, though the selection is cleared for all rows afterwards.
                            If _doc.Application.Username = item.Owner Then
                                ' Both branches assign the same way, so a row showing " leave
                                ' unassigned", with its leading space, is overwritten like any
                                ' other row.
                                If item.NewAssignedKeynote.ToLower = " leave unassigned" Then
                                    item.NewAssignedKeynote = kn.KeyNoteNo
                                    item.Modified = True
                                Else
                                    item.NewAssignedKeynote = kn.KeyNoteNo
                                    item.Modified = True
                                End If
                            End If
                        Next
                        Me.dataGrid.SelectedItems.Clear()
                    Else

                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString)
        End Try
    End Sub

    Private Sub Button_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub Button_Click_1(sender As Object, e As Windows.RoutedEventArgs)
        Try
            ' Access the ViewModel
            Dim viewModel As Object = Me.FindResource("MyViewModelInstance")
            If viewModel IsNot Nothing Then
                Dim auditViewModel As VM_Audit = TryCast(viewModel, VM_Audit)
                If auditViewModel IsNot Nothing Then
                    ' ToList takes a snapshot of the modified rows, so removing rows from
                    ' ElementAssignments inside the loop does not disturb the enumeration.
                    Dim gridViewModel As VM_Audit = Me.dataGrid.DataContext
                    Dim modifiedItems = gridViewModel.ElementAssignments.Where(Function(x) x.Modified = True).ToList

                    For Each item As Audit_UnassignedElements In modifiedItems
                        ' A row whose new keynote equals the existing one gets no transaction, but
                        ' it is still removed below.
                        If item.ExistingKeynote = item.NewAssignedKeynote Then

                        Else

                            ' One transaction per element, so each assignment commits separately.
                            ' A failed write is rolled back when the transaction is disposed, and its
                            ' row stays in the grid.
                            Using t = New Transaction(_doc, "Assign Keynote")
                                t.Start()
                                Try
                                    Dim keyToSave = item.NewAssignedKeynote
                                    ' "remove keynote", in any letter case, becomes an empty
                                    ' string, which clears the element's keynote.
                                    If keyToSave.ToLower = "remove keynote" Then
                                        keyToSave = ""
                                    End If
                                    ' ElementID is held as text and parsed as a Long; a
                                    ' non-numeric value or a missing element throws into the Catch
                                    ' below, which keeps the row.
                                    Dim elementId As ElementId = New ElementId(Long.Parse(item.ElementID))
                                    Dim element As Element = _doc.GetElement(elementId)

                                    Dim KeynoteParameter As Parameter = element.LookupParameter("Keynote")
                                    If KeynoteParameter IsNot Nothing Then
                                        KeynoteParameter.Set(keyToSave)
                                    Else
                                        ' When the parameter is missing, the transaction still
                                        ' commits with no change and the row is removed.
                                        MsgBox("Keynote parameter not found")
                                    End If
                                Catch ex As Exception
                                    MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString)
                                    Continue For
                                End Try
                                t.Commit()
                            End Using
                        End If
                        ' Every processed row leaves the grid, including rows whose keynote was
                        ' unchanged; a row whose write failed stays.
                        gridViewModel.ElementAssignments.Remove(item)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure outside the per-element Try, such as the DataContext not being a
            ' VM_Audit, ends the loop, and the rows already processed stay removed.
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString)
        End Try
    End Sub
End Class
