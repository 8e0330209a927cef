' Registers a KNTagsUpdater with Revit's UpdaterRegistry, marks it optional, and fires it only
' when keynote tags are added; any exception is logged rather than thrown.
Imports Autodesk.Revit.DB

Module setupUpdater
    Public Sub setUpUpdater()
        Try
            Dim updater As KNTagsUpdater = New KNTagsUpdater()

            ' Check if the updater is already registered
            Dim updaterId As UpdaterId = updater.GetUpdaterId()
            ' Returning early makes repeat calls harmless, since Revit rejects registering an
            ' updater id twice.
            If UpdaterRegistry.IsUpdaterRegistered(updaterId) Then
                Return ' Already registered, do nothing
            End If
            'register the updaters
            UpdaterRegistry.RegisterUpdater(updater, True)
            UpdaterRegistry.SetIsUpdaterOptional(updaterId, True)

            'add triggers
            Dim keynoteTagFilter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_KeynoteTags)
            ' Edits or deletions of keynote tags do not trigger the updater.
            UpdaterRegistry.AddTrigger(updaterId, keynoteTagFilter, Element.GetChangeTypeElementAddition)
        Catch ex As Exception
            SharedCode.Logger(ex.Message.ToString + ex.StackTrace.ToString)
        End Try

    End Sub

End Module
