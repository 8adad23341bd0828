' Registers KNTagsUpdater with Revit once, as optional, and triggers it when keynote tags are
' added.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Module setupUpdater

    Public Sub setUpUpdater()
        Try
            Dim tagupdater As KNTagsUpdater = New KNTagsUpdater()

            Dim tagupdaterId As UpdaterId = tagupdater.GetUpdaterId()

            ' Returning here makes repeat calls no-ops, since Revit refuses a second registration
            ' of the same id.
            If UpdaterRegistry.IsUpdaterRegistered(tagupdaterId) Then
                Return
            End If

            UpdaterRegistry.RegisterUpdater(tagupdater, True)
            UpdaterRegistry.SetIsUpdaterOptional(tagupdaterId, True)
            '// change to only trigger on add
            Dim categoryFilter As ElementFilter = New ElementCategoryFilter(BuiltInCategory.OST_KeynoteTags)
            UpdaterRegistry.AddTrigger(tagupdaterId, categoryFilter, Element.GetChangeTypeElementAddition())

        Catch ex As Exception
            ' Any registration failure is shown in a message box and is not rethrown.
            MsgBox(ex.Message.ToString)
        End Try

    End Sub

End Module
