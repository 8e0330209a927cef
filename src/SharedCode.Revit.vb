Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Newtonsoft.Json

''' <summary>
''' The Revit side of SharedCode: the add-in's ids, the project-data and keynote-data schemas, the
''' keynote parameter updater's triggers and the reconciling of keynoted elements after a reload.
''' </summary>
Partial Public Module SharedCode

    ' The AddInId of Masterkey2026Revit.addin; the updater ids are built on it.
    Public ReadOnly MKAddInId As New AddInId(New Guid("8d12e28c-0b94-4906-ae54-e38de51f88ed"))

    ' Project data (the linked Cl_SelectedProject) on the project information.
    Public ReadOnly PDataSchemaGuid As New Guid("ee655466-4900-4e4d-9ae3-7961db98adfc")

    ' Keynote data on keynoted element types, materials and user keynote tags.
    Public ReadOnly DataSchemaGuid As New Guid("d5b9e32e-7a2a-4d14-a745-ab05d758ee57")

    ''' <summary>
    ''' The project-data schema: one string field "ProjectData" holding the Cl_SelectedProject as JSON.
    ''' </summary>
    Public Function createPDataSchema() As Schema
        Dim schema As Schema = Schema.Lookup(PDataSchemaGuid)
        If schema IsNot Nothing Then Return schema

        Dim sb As New SchemaBuilder(PDataSchemaGuid)
        sb.SetReadAccessLevel(AccessLevel.Public)
        sb.SetWriteAccessLevel(AccessLevel.Public)
        sb.SetSchemaName("MKProjectData")
        sb.AddSimpleField("ProjectData", GetType(String))
        Return sb.Finish()
    End Function

    ''' <summary>
    ''' The keynote-data schema GetElementsWithSchema reads.
    ''' </summary>
    Public Function createDataSchema() As Schema
        Dim schema As Schema = Schema.Lookup(DataSchemaGuid)
        If schema IsNot Nothing Then Return schema

        Dim sb As New SchemaBuilder(DataSchemaGuid)
        sb.SetReadAccessLevel(AccessLevel.Public)
        sb.SetWriteAccessLevel(AccessLevel.Public)
        sb.SetSchemaName("MKKeynoteData")
        For Each fieldName As String In {"WS_GUID", "Cluase_GUID", "Cluase_KeyValue", "Cluase_KeyText"}
            sb.AddSimpleField(fieldName, GetType(String))
        Next
        Return sb.Finish()
    End Function

    ''' <summary>
    ''' The specification linked to the project, or Nothing when the project has none.
    ''' </summary>
    Public Function readPGUIDData(doc As Document) As Cl_SelectedProject
        Dim schema As Schema = Schema.Lookup(PDataSchemaGuid)
        If schema Is Nothing Then Return Nothing

        Dim ent As Entity = doc.ProjectInformation.GetEntity(schema)
        If ent Is Nothing OrElse Not ent.IsValid() Then Return Nothing

        Dim json As String = ent.Get(Of String)(schema.GetField("ProjectData"))
        If String.IsNullOrEmpty(json) Then Return Nothing
        Return JsonConvert.DeserializeObject(Of Cl_SelectedProject)(json)
    End Function

    ''' <summary>
    ''' Stores the project's link on the project information. Needs an open transaction.
    ''' </summary>
    Public Sub writePGUIDData(doc As Document, project As Cl_SelectedProject)
        Dim schema As Schema = createPDataSchema()
        Dim ent As New Entity(schema)
        ent.Set(Of String)(schema.GetField("ProjectData"), JsonConvert.SerializeObject(project))
        doc.ProjectInformation.SetEntity(ent)
    End Sub

    ''' <summary>
    ''' KNParmUpdater runs when the Keynote parameter of an element type or a material changes.
    ''' </summary>
    Public Sub setUpdaterTriggers()
        Dim filter As New LogicalOrFilter(New ElementIsElementTypeFilter(), New ElementCategoryFilter(BuiltInCategory.OST_Materials))
        UpdaterRegistry.AddTrigger(updaterId, filter, Element.GetChangeTypeParameter(New ElementId(BuiltInParameter.KEYNOTE_PARAM)))
    End Sub

    ''' <summary>
    ''' A user keynote is held by its tag ("Key Value"); element and material keynotes by "Keynote".
    ''' </summary>
    Public Function keynoteParameter(el As Element) As Parameter
        If el Is Nothing Then Return Nothing
        If TypeOf el Is IndependentTag Then Return el.LookupParameter("Key Value")
        Return el.LookupParameter("Keynote")
    End Function

    ''' <summary>
    ''' The keynote of the loaded specification with this number, as the keynote table holds it.
    ''' </summary>
    Public Function findSpecKeynote(keynoteNo As String) As cl_kn_NextGenDoc
        If String.IsNullOrEmpty(keynoteNo) Then Return Nothing
        Return kn_NextGenDoc.FirstOrDefault(Function(k) k.KeynoteNo = keynoteNo AndAlso k.KeynoteStatus <> "DuplicateWS" AndAlso Not k.KeynoteDeleted)
    End Function

    ''' <summary>
    ''' Sets or removes the element's keynote data so that it follows its keynote value.
    ''' </summary>
    Public Sub syncKeynoteEntity(el As Element)
        Dim p As Parameter = keynoteParameter(el)
        If p Is Nothing Then Return
        Dim kn As cl_kn_NextGenDoc = findSpecKeynote(p.AsString())
        If kn IsNot Nothing Then
            setKeynoteEntity(el, kn)
        Else
            Dim schema As Schema = createDataSchema()
            Dim ent As Entity = el.GetEntity(schema)
            If ent IsNot Nothing AndAlso ent.IsValid() Then el.DeleteEntity(schema)
        End If
    End Sub

    Public Sub setKeynoteEntity(el As Element, kn As cl_kn_NextGenDoc)
        ' The work section is the ancestor just below the top ("Root") row.
        Dim ws As cl_kn_NextGenDoc = kn
        Do
            Dim parent As cl_kn_NextGenDoc = findSpecKeynote(ws.KeynoteParant)
            If parent Is Nothing OrElse parent.KeynoteParant = "Root" Then Exit Do
            ws = parent
        Loop

        Dim schema As Schema = createDataSchema()
        Dim ent As New Entity(schema)
        ent.Set(Of String)(schema.GetField("WS_GUID"), ws.KeynoteGUID)
        ent.Set(Of String)(schema.GetField("Cluase_GUID"), kn.KeynoteGUID)
        ent.Set(Of String)(schema.GetField("Cluase_KeyValue"), kn.KeynoteNo)
        ent.Set(Of String)(schema.GetField("Cluase_KeyText"), kn.KeynoteText)
        el.SetEntity(ent)
    End Sub

    ''' <summary>
    ''' Keynoted elements of this user as GetElementsWithSchema finds them; another user's are left out.
    ''' </summary>
    Private Function ownKeynotedElements(doc As Document) As List(Of cl_ExistingRevitElements)
        Dim found As List(Of cl_ExistingRevitElements) = New ExtEvent_ReloadSpec().GetElementsWithSchema(doc, DataSchemaGuid)
        Return found.Where(Function(x) x.OwnerName = doc.Application.Username).ToList
    End Function

    Private Sub orphanElement(el As Element)
        keynoteParameter(el).Set("Orphaned")
        el.DeleteEntity(createDataSchema())
    End Sub

    ''' <summary>
    ''' Orphans every keynoted element of this user (the specification is being replaced). Needs an
    ''' open transaction.
    ''' </summary>
    Public Sub orphanKeynotes(doc As Document)
        For Each item As cl_ExistingRevitElements In ownKeynotedElements(doc)
            orphanElement(doc.GetElement(item.ElementID))
        Next
    End Sub

    ''' <summary>
    ''' After a reload: keynoted elements follow kn_NextGenDoc by their clause GUID. A renumbered
    ''' keynote gives the element its new number; a keynote no longer there makes it "Orphaned".
    ''' Elements owned by another user are left alone.
    ''' </summary>
    Public Sub reconcileElements(doc As Document)
        Dim items As List(Of cl_ExistingRevitElements) = ownKeynotedElements(doc)
        If items.Count = 0 Then Return

        Dim wasManRefresh As Boolean = ManRefresh
        ManRefresh = True
        Try
            Dim t As New Transaction(doc, "Reconcile Keynotes")
            t.Start()
            For Each item As cl_ExistingRevitElements In items
                Dim el As Element = doc.GetElement(item.ElementID)
                Dim clauseGuid As String = item.KeynoteClauseGUID
                Dim rows As List(Of cl_kn_NextGenDoc) = kn_NextGenDoc.Where(Function(k) clauseGuid <> "" AndAlso k.KeynoteGUID = clauseGuid AndAlso k.KeynoteStatus <> "DuplicateWS" AndAlso Not k.KeynoteDeleted).ToList
                ' A long keynote ("number.") follows the long row, a short one the short row.
                Dim kn As cl_kn_NextGenDoc = If(rows.FirstOrDefault(Function(k) k.KeynoteNo.EndsWith(".") = item.KeynoteNo.EndsWith(".")), rows.FirstOrDefault())

                If kn Is Nothing Then
                    orphanElement(el)
                ElseIf kn.KeynoteNo <> item.KeynoteNo OrElse kn.KeynoteText <> item.KeynoteText OrElse keynoteParameter(el).AsString() <> kn.KeynoteNo Then
                    keynoteParameter(el).Set(kn.KeynoteNo)
                    setKeynoteEntity(el, kn)
                End If
            Next
            t.Commit()
        Finally
            ManRefresh = wasManRefresh
        End Try
    End Sub

End Module
