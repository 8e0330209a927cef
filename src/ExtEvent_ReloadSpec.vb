' Revit runs this external event handler in API context to reload the project's keynote table and
' bring elements in line with it. Execute first stops if another user holds the table. It then
' either reloads the latest model from central or reloads the keynote file through reloadResource,
' and calls reconcileElements. A workshared model is then synchronized and all borrowed items are
' relinquished; otherwise the spec detail source is regenerated from the cache. Progress is shown
' through the shared SharedVM and ManRefresh state. GetElementsWithSchema separately collects
' elements carrying a given extensible-storage schema into cl_ExistingRevitElements records.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Windows.Threading

Public Class ExtEvent_ReloadSpec
    Implements IExternalEventHandler
    Public _data As String
    ''' <summary>
    ''' Cleared by SetData and returned by IsCompleted.
    ''' </summary>
    Private _isCompleted As Boolean ' To signal completion

    Public Property Test As String = ""

    ' The method that Revit will invoke in context
    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute

        ' A Finally resets ManRefresh and hides the progress bar on every exit path, the early
        ' exit below and a failure included.
        ManRefresh = True
        Try
            SharedVM.Status = "Reloading Spec... "
            SharedVM.PBarVisibility = Visibility.Visible
            ' The table is fetched once, and its Id is used by both the checkout check and the
            ' model-updates query below.
            Dim keyTable = KeynoteTable.GetKeynoteTable(app.ActiveUIDocument.Document)

            If app.ActiveUIDocument.Document.IsWorkshared Then
                Dim OwnerName As String = ""
                ' GetCheckoutStatus fills OwnerName by reference with the user holding the table,
                ' which is the name the dialog shows.
                Dim status As CheckoutStatus = WorksharingUtils.GetCheckoutStatus(app.ActiveUIDocument.Document, keyTable.Id, OwnerName)

                ' Only a table owned by another user stops the run; a table owned by the current
                ' user or by nobody goes on to the reload.
                If status = CheckoutStatus.OwnedByOtherUser Then
                    ' The Keynote Table is checked out by another user.
                    Dim message As String = "The Keynote Table is currently checked out by " & OwnerName & ". Please try again later."
                    TaskDialog.Show("Keynote Table Checked Out", message)
                    SharedVM.PBarVisibility = Visibility.Hidden
                    ManRefresh = False
                    Exit Sub
                Else

                End If
            End If


            Dim GetModelUpdatesStatus As ModelUpdatesStatus


            If app.ActiveUIDocument.Document.IsWorkshared Then
                ' When central holds newer changes to the table, ReloadLatest pulls the whole
                ' model from central instead of reloading the keynote file; any other status
                ' reloads the file locally.
                GetModelUpdatesStatus = WorksharingUtils.GetModelUpdatesStatus(app.ActiveUIDocument.Document, keyTable.Id)
                If GetModelUpdatesStatus = ModelUpdatesStatus.UpdatedInCentral Then
                    Dim options As ReloadLatestOptions = New ReloadLatestOptions()
                    app.ActiveUIDocument.Document.ReloadLatest(options)
                Else

                    reloadResource(app.ActiveUIDocument.Document)
                End If
            Else
                reloadResource(app.ActiveUIDocument.Document)
            End If

            ' reconcileElements runs after whichever reload path was taken, so it works against
            ' the refreshed table.
            reconcileElements(app.ActiveUIDocument.Document)


            If app.ActiveUIDocument.Document.IsWorkshared Then
                ' In a workshared model the reload is pushed to central, and every borrowed
                ' element and workset is then released so other users can edit them; the spec
                ' detail source is regenerated only for non-workshared models.
                app.ActiveUIDocument.Document.SynchronizeWithCentral(New TransactWithCentralOptions(), New SynchronizeWithCentralOptions())
                RelinquishAllBorrowedElements(app.ActiveUIDocument.Document)
            Else
                Logger("Finshed Reloading Spec... ")
                SharedVM.UseCache = True
                SharedVM.GenerateSpecDetailSource()
            End If
        Finally
            SharedVM.PBarVisibility = Visibility.Hidden
            ManRefresh = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns one record per collected element that carries a valid entity of the schema; an
    ''' unknown schema GUID returns an empty list.
    ''' </summary>
    Public Function GetElementsWithSchema(doc As Document, schemaGuid As Guid) As List(Of cl_ExistingRevitElements)

        Dim AllTheParameters As New List(Of cl_ExistingRevitElements)

        ' Look up the schema using its GUID.
        Dim schema As ExtensibleStorage.Schema = ExtensibleStorage.Schema.Lookup(schemaGuid)
        If schema Is Nothing Then
            ' Schema not found.
            Return AllTheParameters
        End If

        Dim admin = New FilteredElementCollector(doc)
        ' The candidates are all element types plus elements in the Materials category, and
        ' independent tags are added by the union below.
        Dim extractorFilter = New LogicalOrFilter(New ElementIsElementTypeFilter(), New ElementCategoryFilter(BuiltInCategory.OST_Materials))
        Dim elements As New FilteredElementCollector(doc)
        elements.WherePasses(extractorFilter)
        Try
            ' If the tag union throws, the loop still runs over the types and materials alone.
            elements.UnionWith(admin.OfClass(GetType(IndependentTag)))
        Catch ex As Exception

        End Try


        Dim OwnerName As String

        ' Loop through the collected elements.
        For Each e As Element In elements
            Dim entity As Autodesk.Revit.DB.ExtensibleStorage.Entity = e.GetEntity(schema)

            If entity IsNot Nothing AndAlso entity.IsValid Then
                ' Retrieve the string fields.
                Dim SharedGUID As String = ""
                Dim CluaseGUID As String = ""
                Dim KeyNoteNo As String = ""
                Dim KeyText As String = ""
                ' Each field is read in its own Try, so a field that is missing or fails to read
                ' stays an empty string while the other fields are still read.
                Try
                    SharedGUID = entity.Get(Of String)(schema.GetField("WS_GUID"))
                Catch ex As Exception

                End Try
                Try
                    CluaseGUID = entity.Get(Of String)(schema.GetField("Cluase_GUID"))
                Catch ex As Exception

                End Try
                Try
                    KeyNoteNo = entity.Get(Of String)(schema.GetField("Cluase_KeyValue"))
                Catch ex As Exception

                End Try
                Try
                    KeyText = entity.Get(Of String)(schema.GetField("Cluase_KeyText"))
                Catch ex As Exception

                End Try

                OwnerName = ""
                ' In a non-workshared model the current user is the owner. In a workshared model
                ' the owner is the other user when someone else holds the element, and the current
                ' user otherwise; if the status query throws, the owner stays empty.
                If doc.IsWorkshared = False Then
                    OwnerName = doc.Application.Username
                Else

                    Try
                        Dim status As CheckoutStatus = WorksharingUtils.GetCheckoutStatus(doc, e.Id, OwnerName)

                        If status = CheckoutStatus.OwnedByOtherUser Then
                        Else
                            OwnerName = doc.Application.Username
                        End If
                    Catch ex As Exception

                    End Try
                End If
                Dim NewElement As New cl_ExistingRevitElements()
                NewElement.ElementName = e.Name
                NewElement.ElementID = e.Id
                NewElement.KeynoteNo = KeyNoteNo
                NewElement.KeynoteText = KeyText
                NewElement.KeynoteWSGUID = SharedGUID
                NewElement.KeynoteClauseGUID = CluaseGUID
                NewElement.OwnerName = OwnerName
                NewElement.Cat = e.Category.Name

                Try
                    ' The implicit cast throws for elements that are not a FamilySymbol, such as
                    ' materials and tags, so FamilyName is left unset for them.
                    Dim testelement As FamilySymbol = e
                    NewElement.FamilyName = testelement.FamilyName
                Catch ex As Exception

                End Try


                AllTheParameters.Add(NewElement)

            End If
        Next

        ' Return the list of elements that have the entity with the schema.
        Return AllTheParameters
    End Function

    Private Sub RelinquishAllBorrowedElements(doc As Document)

        ' Relinquish all borrowed elements, worksets, and other user-borrowed resources.
        Dim transactOptions As New TransactWithCentralOptions()
        ' Together with the flags below, this makes RelinquishOwnership release checked-out
        ' elements and user, family, standard and view worksets in one call.
        Dim relinquishOptions As New RelinquishOptions(True)
        relinquishOptions.UserWorksets = True
        relinquishOptions.CheckedOutElements = True
        relinquishOptions.FamilyWorksets = True
        relinquishOptions.StandardWorksets = True
        relinquishOptions.ViewWorksets = True

        WorksharingUtils.RelinquishOwnership(doc, relinquishOptions, transactOptions)


    End Sub


    ''' <summary>
    ''' Reloads the keynote table from its external resource in its own transaction. The transaction
    ''' is rolled back when the load status is Failure or the reload throws. Exceptions are logged,
    ''' not rethrown.
    ''' </summary>
    Private Sub reloadResource(doc As Document)
        ' Reload fills LoadInfo with its failure messages. MSG starts as an empty list, so the
        ' second logging block still works when the first Try fails before MSG is assigned.
        Dim LoadInfo As New KeyBasedTreeEntriesLoadResults
        Dim MSG As New List(Of FailureMessage)

        Try
            Logger("Going to reload Reosurce.")
            Dim keyTable As KeynoteTable = KeynoteTable.GetKeynoteTable(doc)
            ' The resource reference is read before and after Reload so the log shows the version
            ' change.
            Dim myExternalFileReference As ExternalResourceReference = keyTable.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)

            Logger("Keynote Table version before Reload = " & myExternalFileReference.Version.ToString)

            Dim loadStatus As ExternalResourceLoadStatus
            ' A reload that throws leaves the Using with the transaction started, and disposing
            ' rolls it back.
            Using t As Transaction = New Transaction(doc, "Reload")
                t.Start()
                loadStatus = keyTable.Reload(LoadInfo)

                ' Only a Failure status rolls back; every other status commits.
                If loadStatus = ExternalResourceLoadStatus.Failure Then
                    t.RollBack()
                Else
                    t.Commit()
                End If
            End Using


            Dim myExternalFileReference2 As ExternalResourceReference = keyTable.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
            Logger("Keynote Table version after Reload = " & myExternalFileReference2.Version.ToString)

            Try
                Logger("Reloading Keynote Table for Document => " & doc.PathName.ToString)
            Catch ex As Exception

            End Try

            Logger("Reload was???? => " & loadStatus.ToString)

            MSG = LoadInfo.GetFailureMessages

            Logger("Msg Failure count => " & MSG.Count.ToString)

            For Each item In MSG
                Logger(item.GetDescriptionText)
            Next

            Logger("Sucessfully Reloaded Resource.")
        Catch ex As Exception
            Logger(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString)
        End Try


        ' The messages are logged a second time here; if the first Try threw before MSG was
        ' filled, the count logged is zero.
        Try

            Logger("Msg Failure count => " & MSG.Count.ToString)

            For Each item In MSG
                Logger(item.GetDescriptionText)
            Next
        Catch ex As Exception

        End Try


    End Sub

#Region "Get Name, Set Data and comp"

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return Nothing
    End Function


    Public Sub SetData(data As String)
        _data = data
        ' Resets the flag that IsCompleted reports.
        _isCompleted = False
    End Sub

    Public Function IsCompleted() As Boolean
        Return _isCompleted
    End Function

#End Region

End Class
