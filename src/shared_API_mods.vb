Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage

''' <summary>
''' The add-in's link data on Revit elements and on the project information, and the ownership
''' checks for a workshared model.
''' </summary>
Public Module shared_API_mods

    ''' <summary>
    ''' Stores the keynote's link data on the element (SharedCode.createDataSchema). The caller has
    ''' the transaction open.
    ''' </summary>
    Public Sub writeElementGUIDData(ByVal parentKey As String, ByVal keynoteGUID As String, ByVal el As Element, ByVal keynoteNo As String, ByVal keynoteText As String)
        Dim schema As Schema = SharedCode.createDataSchema()
        Dim entity As New Entity(schema)
        entity.Set(Of String)(schema.GetField("KeynoteParant"), parentKey)
        entity.Set(Of String)(schema.GetField("KeynoteGUID"), keynoteGUID)
        entity.Set(Of String)(schema.GetField("KeynoteNo"), keynoteNo)
        entity.Set(Of String)(schema.GetField("KeynoteText"), keynoteText)
        el.SetEntity(entity)
    End Sub

    ''' <summary>
    ''' The keynote of kn_NextGenDoc that the keynote tag shows (its key value); Nothing when absent.
    ''' </summary>
    Public Function getKNInfoFromTag(ByVal id As ElementId) As cl_kn_NextGenDoc
        Dim el As Element = SharedCode.get_cDoc().GetElement(id)
        Return findKN(el, el.Parameter(BuiltInParameter.KEYNOTE_NUMBER).AsString)
    End Function

    ''' <summary>
    ''' The keynote of kn_NextGenDoc that the element carries; Nothing when absent.
    ''' </summary>
    Public Function getKNInfoFromElement(ByVal id As ElementId) As cl_kn_NextGenDoc
        Dim el As Element = SharedCode.get_cDoc().GetElement(id)
        Dim kp As Parameter = el.Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM)
        If kp Is Nothing Then Return Nothing
        Return findKN(el, kp.AsString)
    End Function

    ''' <summary>
    ''' An element marked "Orphaned", "Removed" or "Duplicate WS" (ExtEvent) gets back its own link
    ''' data with that KeynoteType, so the updaters leave it as it is; any other number is looked up.
    ''' </summary>
    Private Function findKN(ByVal el As Element, ByVal keynoteNo As String) As cl_kn_NextGenDoc
        If keynoteNo = "Orphaned" Or keynoteNo = "Removed" Or keynoteNo = "Duplicate WS" Then
            Dim kn As New cl_kn_NextGenDoc
            kn.KeynoteNo = keynoteNo
            kn.KeynoteType = keynoteNo
            Dim schema As Schema = SharedCode.createDataSchema()
            Dim entity As Entity = el.GetEntity(schema)
            If entity.IsValid() Then
                kn.KeynoteParant = entity.Get(Of String)(schema.GetField("KeynoteParant"))
                kn.KeynoteGUID = entity.Get(Of String)(schema.GetField("KeynoteGUID"))
                kn.KeynoteText = entity.Get(Of String)(schema.GetField("KeynoteText"))
            End If
            Return kn
        End If
        Return SharedVars.kn_NextGenDoc.FirstOrDefault(Function(k) k.KeynoteNo = keynoteNo)
    End Function

    ''' <summary>
    ''' The elements of the active document that are linked to a keynote of the specification
    ''' (link data with a keynote GUID). OwnerName is the user holding the element, or the current
    ''' user when nobody else does.
    ''' </summary>
    Public Function getExistingMKRevitElements() As List(Of cl_ExistingRevitElements)
        Dim doc As Document = SharedCode.get_cDoc()
        Dim schema As Schema = SharedCode.createDataSchema()
        Dim mkElements As New List(Of cl_ExistingRevitElements)
        For Each el As Element In New FilteredElementCollector(doc).WhereElementIsNotElementType()
            Dim entity As Entity = el.GetEntity(schema)
            If entity.IsValid() AndAlso entity.Get(Of String)(schema.GetField("KeynoteGUID")) <> "" Then
                Dim mkel As New cl_ExistingRevitElements
                mkel.ElementID = el.Id
                mkel.KeynoteNo = entity.Get(Of String)(schema.GetField("KeynoteNo"))
                mkel.KeynoteClauseGUID = entity.Get(Of String)(schema.GetField("KeynoteGUID"))
                Dim owner As String = ""
                If WorksharingUtils.GetCheckoutStatus(doc, el.Id, owner) <> CheckoutStatus.OwnedByOtherUser Then owner = doc.Application.Username
                mkel.OwnerName = owner
                ' Elements without a family (a material, a system element) keep an empty FamilyName.
                Dim fp As Parameter = el.Parameter(BuiltInParameter.ELEM_FAMILY_PARAM)
                If fp IsNot Nothing Then mkel.FamilyName = fp.AsValueString
                mkel.ElementName = el.Name
                mkel.Cat = el.Category.Name
                mkElements.Add(mkel)
            End If
        Next
        SharedCode.Logger("MasterKey elements found => " + mkElements.Count.ToString)
        Return mkElements
    End Function

    ''' <summary>
    ''' Links the active document to the specification: WS_GUID and WS_DocName on ProjectInformation,
    ''' in its own transaction.
    ''' </summary>
    Public Sub setSpecGUIDtoProject(ByVal specGUID As String, ByVal docName As String)
        Dim doc As Document = SharedCode.get_cDoc()
        Dim schema As Schema = SharedCode.createPDataSchema()
        Using t As New Transaction(doc, "Link Specification")
            t.Start()
            Dim entity As New Entity(schema)
            entity.Set(Of String)(schema.GetField("WS_GUID"), specGUID)
            entity.Set(Of String)(schema.GetField("WS_DocName"), docName)
            doc.ProjectInformation.SetEntity(entity)
            t.Commit()
        End Using
        SharedCode.Logger("Specification linked => " + specGUID + " " + docName)
    End Sub

    ''' <summary>
    ''' False, after telling the user, when another user holds the active document's Project
    ''' Information (where the link to the specification is kept).
    ''' </summary>
    Public Function doYouHavePermissiontoEditPInfo() As Boolean
        Dim doc As Document = SharedCode.get_cDoc()
        Dim owner As String = ""
        If WorksharingUtils.GetCheckoutStatus(doc, doc.ProjectInformation.Id, owner) = CheckoutStatus.OwnedByOtherUser Then
            Autodesk.Revit.UI.TaskDialog.Show("MasterKey", "Project Information is owned by " + owner + ". The specification can be linked once " + owner + " relinquishes it.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' False, after telling the user, when other users hold keynoted elements of RevitMKElements;
    ''' those elements cannot be changed until they are relinquished.
    ''' </summary>
    Public Function doYouHavePermissiontoEditRevitElements() As Boolean
        Dim owners As List(Of String) = (From mkel In SharedVars.RevitMKElements
                                         Where mkel.OwnerName <> SharedVars.formapp.Application.Username
                                         Select mkel.OwnerName).Distinct().ToList()
        If owners.Count > 0 Then
            Autodesk.Revit.UI.TaskDialog.Show("MasterKey", "Some keynoted elements are owned by " + String.Join(", ", owners) + ". They cannot be changed until they are relinquished.")
            Return False
        End If
        Return True
    End Function

End Module
