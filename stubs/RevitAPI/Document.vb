' Stand-in for Revit's API (Autodesk.Revit.DB: documents, elements, categories and parameters),
' written for this project's tests. Plain and in memory.
Imports System.Text.RegularExpressions
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Events

Namespace Autodesk.Revit.DB

    ''' <summary>A project or family open in the session, holding its elements in memory.</summary>
    Public Class Document
        Friend ReadOnly Elements As New List(Of Element)
        Friend ReadOnly Owners As New Dictionary(Of ElementId, String)
        Friend ReadOnly Keynotes As KeynoteTable
        Friend ReadOnly DefaultView As View
        Private lastId As Integer = 300000
        ' What the open transaction has done: undo steps, and the ids added or modified.
        Friend OpenTransaction As Transaction
        Friend ReadOnly UndoLog As New List(Of Action)
        Friend ReadOnly AddedIds As New List(Of ElementId)
        Friend ReadOnly ModifiedIds As New List(Of ElementId)
        Friend RunningUpdaters As Boolean

        Friend Sub New(app As Application, pathName As String)
            Me.Application = app
            Me.PathName = pathName
            IsFamilyDocument = pathName.EndsWith(".rfa", StringComparison.OrdinalIgnoreCase)
            ProjectInformation = AddElement(New ProjectInfo(Me))
            Keynotes = AddElement(New KeynoteTable(Me))
            DefaultView = AddElement(New View(Me))
        End Sub

        ''' <summary>The session the document is open in.</summary>
        Public ReadOnly Property Application As Application
        ''' <summary>The file path; "" for a document never saved.</summary>
        Public ReadOnly Property PathName As String
        ''' <summary>True for a family (.rfa) document.</summary>
        Public ReadOnly Property IsFamilyDocument As Boolean
        ''' <summary>True when the document is workshared (the host sets it).</summary>
        Public Property IsWorkshared As Boolean
        ''' <summary>The document's Project Information element.</summary>
        Public ReadOnly Property ProjectInformation As ProjectInfo

        ''' <summary>The element with this id, or Nothing.</summary>
        Public Function GetElement(id As ElementId) As Element
            Return Elements.Find(Function(e) e.Id.Equals(id))
        End Function

        ''' <summary>The element a picked reference points at, or Nothing.</summary>
        Public Function GetElement(reference As Reference) As Element
            Return GetElement(reference.ElementId)
        End Function

        ''' <summary>Loads a family file into the document (a new element named after the file); False when the file is missing.</summary>
        Public Function LoadFamily(filename As String) As Boolean
            RequireTransaction()
            If Not IO.File.Exists(filename) Then Return False
            ' Named as on Windows, where a backslash separates folders.
            AddElement(New Element(Me, Nothing, IO.Path.GetFileNameWithoutExtension(filename.Replace("\"c, IO.Path.DirectorySeparatorChar))))
            Return True
        End Function

        ''' <summary>Puts an element of a category into the model (host); inside a transaction it counts as added.</summary>
        Public Function CreateElement(category As BuiltInCategory, Optional name As String = "") As Element
            Dim params = If(category = BuiltInCategory.OST_KeynoteTags, Element.TagParameters, Element.ModelParameters)
            Return AddElement(New Element(Me, DB.Category.Of(category), name, params))
        End Function

        ''' <summary>Makes a user the owner of an element, as worksharing does (host); "" for nobody.</summary>
        Public Sub SetElementOwner(id As ElementId, owner As String)
            Owners(id) = owner
        End Sub

        ''' <summary>The user saves the document (host): raises DocumentSaved.</summary>
        Public Sub Save()
            Application.Controlled.OnSaved(Me)
        End Sub

        ''' <summary>The user synchronizes with central (host): raises DocumentSynchronizingWithCentral, relinquishes the current user's elements if the options say so, then raises DocumentSynchronizedWithCentral.</summary>
        Public Sub SynchronizeWithCentral()
            Dim args As New DocumentSynchronizingWithCentralEventArgs(Me, New SynchronizeWithCentralOptions())
            Application.Controlled.OnSynchronizing(args)
            Dim relinquish = args.Options.GetRelinquishOptions()
            If relinquish IsNot Nothing AndAlso relinquish.CheckedOutElements Then
                For Each id In Owners.Keys.ToList()
                    If Owners(id) = Application.Username Then Owners(id) = ""
                Next
            End If
            Application.Controlled.OnSynchronized(Me)
        End Sub

        Friend Function NewId() As ElementId
            lastId += 1
            Return New ElementId(lastId)
        End Function

        ''' <summary>Adds an element; inside a transaction it is recorded as added and removed again on rollback.</summary>
        Friend Function AddElement(Of T As Element)(el As T) As T
            Elements.Add(el)
            If OpenTransaction IsNot Nothing Then
                UndoLog.Add(Sub() Elements.Remove(el))
                If Not RunningUpdaters Then AddedIds.Add(el.Id)
            End If
            Return el
        End Function

        ''' <summary>Throws as Revit does when the model is changed outside a transaction.</summary>
        Friend Sub RequireTransaction()
            If OpenTransaction Is Nothing Then
                Throw New Autodesk.Revit.Exceptions.ModificationOutsideTransactionException("Attempt to modify the model outside of transaction.")
            End If
        End Sub

        ''' <summary>Records a change of an element: its undo step and, outside updaters, the element as modified.</summary>
        Friend Sub RecordChange(el As Element, undo As Action)
            RequireTransaction()
            UndoLog.Add(undo)
            If Not RunningUpdaters AndAlso Not AddedIds.Contains(el.Id) AndAlso Not ModifiedIds.Contains(el.Id) Then
                ModifiedIds.Add(el.Id)
            End If
        End Sub

        ''' <summary>Undoes the changes recorded after the first <paramref name="keep"/> undo steps.</summary>
        Friend Sub UndoTo(keep As Integer)
            For i = UndoLog.Count - 1 To keep Step -1
                UndoLog(i).Invoke()
            Next
            UndoLog.RemoveRange(keep, UndoLog.Count - keep)
        End Sub

        Friend Sub ClearChanges()
            UndoLog.Clear()
            AddedIds.Clear()
            ModifiedIds.Clear()
        End Sub
    End Class

    ''' <summary>An element of a document: id, name, category, parameters and extensible-storage entities.</summary>
    Public Class Element
        ''' <summary>The parameters a keynote tag has.</summary>
        ''' <remarks>The TYPE_ parameters are those of the tag's type, reached through the tag here.</remarks>
        Friend Shared ReadOnly TagParameters As BuiltInParameter() = {BuiltInParameter.KEYNOTE_PARAM, BuiltInParameter.KEYNOTE_TEXT, BuiltInParameter.KEYNOTE_NUMBER, BuiltInParameter.KEY_SOURCE_PARAM, BuiltInParameter.TYPE_KEYNOTE_TEXT, BuiltInParameter.TYPE_UNIFORMAT_CODE, BuiltInParameter.TYPE_OMNICLASS_CODE}
        ''' <summary>The parameters a model element has.</summary>
        Friend Shared ReadOnly ModelParameters As BuiltInParameter() = {BuiltInParameter.ALL_MODEL_KEYNOTE, BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM, BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT, BuiltInParameter.KEYNOTE_PARAM, BuiltInParameter.TYPE_KEYNOTE_TEXT, BuiltInParameter.TYPE_UNIFORMAT_CODE, BuiltInParameter.TYPE_OMNICLASS_CODE}
        Friend ReadOnly Doc As Document
        Private ReadOnly params As New Dictionary(Of BuiltInParameter, Autodesk.Revit.DB.Parameter)
        Friend ReadOnly Entities As New Dictionary(Of Guid, Dictionary(Of String, Object))

        Friend Sub New(doc As Document, category As Category, name As String, ParamArray parameterIds As BuiltInParameter())
            Me.Doc = doc
            Me.Category = category
            Me.Name = name
            Id = doc.NewId()
            For Each bip In parameterIds
                params(bip) = New Autodesk.Revit.DB.Parameter(Me)
            Next
        End Sub

        ''' <summary>The element's id in its document.</summary>
        Public ReadOnly Property Id As ElementId
        ''' <summary>The element's name.</summary>
        Public ReadOnly Property Name As String
        ''' <summary>The element's category, or Nothing.</summary>
        Public ReadOnly Property Category As Category

        ''' <summary>The built-in parameter, or Nothing when the element does not have it.</summary>
        Public Function Parameter(parameterId As BuiltInParameter) As Autodesk.Revit.DB.Parameter
            Dim p As Autodesk.Revit.DB.Parameter = Nothing
            params.TryGetValue(parameterId, p)
            Return p
        End Function

        ''' <summary>A copy of the entity stored for the schema; an invalid entity when there is none.</summary>
        Public Function GetEntity(schema As ExtensibleStorage.Schema) As ExtensibleStorage.Entity
            Dim values As Dictionary(Of String, Object) = Nothing
            If Not Entities.TryGetValue(schema.GUID, values) Then Return New ExtensibleStorage.Entity()
            Return New ExtensibleStorage.Entity(schema, New Dictionary(Of String, Object)(values))
        End Function

        ''' <summary>Stores a copy of the entity on the element (inside a transaction).</summary>
        Public Sub SetEntity(entity As ExtensibleStorage.Entity)
            If Not entity.IsValid() Then Throw New ArgumentException("The entity is not valid.")
            Dim key = entity.Schema.GUID
            Dim old As Dictionary(Of String, Object) = Nothing
            Entities.TryGetValue(key, old)
            Doc.RecordChange(Me, Sub() If old Is Nothing Then Entities.Remove(key) Else Entities(key) = old)
            Entities(key) = New Dictionary(Of String, Object)(entity.Values)
        End Sub

        ''' <summary>Trigger on elements added in a transaction.</summary>
        Public Shared Function GetChangeTypeElementAddition() As ChangeType
            Return ChangeType.Addition
        End Function

        ''' <summary>Trigger on any change of an existing element (parameters or entities).</summary>
        Public Shared Function GetChangeTypeAny() As ChangeType
            Return ChangeType.Modification
        End Function
    End Class

    ''' <summary>A built-in parameter of an element, holding a string.</summary>
    Public Class Parameter
        Private ReadOnly owner As Element
        Private value As String = ""

        Friend Sub New(owner As Element)
            Me.owner = owner
        End Sub

        ''' <summary>The value.</summary>
        Public Function AsString() As String
            Return value
        End Function

        ''' <summary>The value as shown to the user (the same text).</summary>
        Public Function AsValueString() As String
            Return value
        End Function

        Friend Sub InitialValue(newValue As String)
            value = newValue
        End Sub

        ''' <summary>Sets the value inside a transaction; the element counts as modified.</summary>
        Public Function [Set](newValue As String) As Boolean
            Dim old = value
            owner.Doc.RecordChange(owner, Sub() value = old)
            value = newValue
            Return True
        End Function
    End Class

    ''' <summary>Identifies an element in a document by its integer value.</summary>
    Public Class ElementId
        ''' <summary>The integer value.</summary>
        Public ReadOnly Property IntegerValue As Integer

        ''' <summary>An id with this integer value.</summary>
        Public Sub New(id As Integer)
            IntegerValue = id
        End Sub

        Public Overrides Function ToString() As String
            Return IntegerValue.ToString()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ElementId)
            Return other IsNot Nothing AndAlso other.IntegerValue = IntegerValue
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return IntegerValue
        End Function

        Public Shared Operator =(a As ElementId, b As ElementId) As Boolean
            Return Object.Equals(a, b)
        End Operator

        Public Shared Operator <>(a As ElementId, b As ElementId) As Boolean
            Return Not Object.Equals(a, b)
        End Operator
    End Class

    ''' <summary>An element category; its Id is the ElementId of the BuiltInCategory value.</summary>
    Public Class Category
        Private Shared ReadOnly known As New Dictionary(Of BuiltInCategory, Category)

        Private Sub New(bic As BuiltInCategory)
            Id = New ElementId(CInt(bic))
            Name = Regex.Replace(bic.ToString().Substring(4), "(?<=[a-z])(?=[A-Z])", " ")
        End Sub

        ''' <summary>The ElementId of the built-in category value.</summary>
        Public ReadOnly Property Id As ElementId
        ''' <summary>The category's name, e.g. "Keynote Tags".</summary>
        Public ReadOnly Property Name As String

        Friend Shared Function [Of](bic As BuiltInCategory) As Category
            SyncLock known
                If Not known.ContainsKey(bic) Then known(bic) = New Category(bic)
                Return known(bic)
            End SyncLock
        End Function
    End Class

    ''' <summary>The built-in categories used here.</summary>
    Public Enum BuiltInCategory
        OST_KeynoteTags = -2005300
        OST_ProjectInformation = -2003101
        OST_Views = -2000279
        OST_Walls = -2000011
        OST_Doors = -2000023
        OST_Windows = -2000014
    End Enum

    ''' <summary>The built-in parameters used here; the three keynote parameters of a tag keep the values the add-in casts from integers.</summary>
    Public Enum BuiltInParameter
        KEYNOTE_PARAM = -1140422
        KEYNOTE_NUMBER = -1140421
        KEYNOTE_TEXT = -1140418
        KEY_SOURCE_PARAM = -1009001
        ALL_MODEL_KEYNOTE = -1009101
        ALL_MODEL_KEYNOTE_PARAM = -1009102
        ALL_MODEL_KEYNOTE_TEXT = -1009103
        TYPE_KEYNOTE_TEXT = -1009201
        TYPE_UNIFORMAT_CODE = -1009202
        TYPE_OMNICLASS_CODE = -1009203
        ELEM_FAMILY_PARAM = -1002002
    End Enum

    ''' <summary>The Project Information element of a document.</summary>
    Public Class ProjectInfo
        Inherits Element
        Friend Sub New(doc As Document)
            MyBase.New(doc, DB.Category.Of(BuiltInCategory.OST_ProjectInformation), "Project Information")
        End Sub
    End Class

    ''' <summary>A view of a document (each document has one here).</summary>
    Public Class View
        Inherits Element
        Friend Sub New(doc As Document)
            MyBase.New(doc, DB.Category.Of(BuiltInCategory.OST_Views), "View")
        End Sub

        ''' <summary>The document the view shows.</summary>
        Public ReadOnly Property Document As Document
            Get
                Return Doc
            End Get
        End Property
    End Class

    ''' <summary>A keynote tag placed on an element by a keynote command.</summary>
    Public Class IndependentTag
        Inherits Element
        Friend Sub New(doc As Document, tagged As ElementId, keySource As String)
            MyBase.New(doc, DB.Category.Of(BuiltInCategory.OST_KeynoteTags), "Keynote Tag", TagParameters)
            TaggedLocalElementId = tagged
            Parameter(BuiltInParameter.KEY_SOURCE_PARAM).InitialValue(keySource)
        End Sub

        ''' <summary>The element the tag points at.</summary>
        Public ReadOnly Property TaggedLocalElementId As ElementId
    End Class

    ''' <summary>A picked element.</summary>
    Public Class Reference
        Friend Sub New(id As ElementId)
            ElementId = id
        End Sub
        ''' <summary>The id of the picked element.</summary>
        Public ReadOnly Property ElementId As ElementId
    End Class

    ''' <summary>A point (only a parameter type here).</summary>
    Public Class XYZ
    End Class

    ''' <summary>The elements handed to an external command (empty here).</summary>
    Public Class ElementSet
    End Class

    ''' <summary>A rectangle in screen coordinates.</summary>
    Public Class Rectangle
        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub
        Public ReadOnly Property Left As Integer
        Public ReadOnly Property Top As Integer
        Public ReadOnly Property Right As Integer
        Public ReadOnly Property Bottom As Integer
    End Class

    ''' <summary>Result codes of a database-level application.</summary>
    Public Enum ExternalDBApplicationResult
        Succeeded = 0
        Failed = -1
        Cancelled = 1
    End Enum

    ''' <summary>Collects the elements of a document.</summary>
    Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private elements As IEnumerable(Of Element)

        ''' <summary>All elements of the document.</summary>
        Public Sub New(document As Document)
            elements = document.Elements.ToList()
        End Sub

        ''' <summary>Keeps the elements of one category.</summary>
        Public Function OfCategory(category As BuiltInCategory) As FilteredElementCollector
            Dim filter As New ElementCategoryFilter(category)
            elements = elements.Where(AddressOf filter.Passes).ToList()
            Return Me
        End Function

        ''' <summary>Keeps the elements that are not element types (all of them here).</summary>
        Public Function WhereElementIsNotElementType() As FilteredElementCollector
            Return Me
        End Function

        ''' <summary>The collected elements.</summary>
        Public Function ToElements() As IList(Of Element)
            Return elements.ToList()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return elements.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A condition on elements.</summary>
    Public MustInherit Class ElementFilter
        Friend MustOverride Function Passes(e As Element) As Boolean
    End Class

    ''' <summary>Passes the elements of one category.</summary>
    Public Class ElementCategoryFilter
        Inherits ElementFilter
        Private ReadOnly category As BuiltInCategory

        Public Sub New(category As BuiltInCategory)
            Me.category = category
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Return e IsNot Nothing AndAlso e.Category IsNot Nothing AndAlso e.Category.Id.IntegerValue = CInt(category)
        End Function
    End Class

    ''' <summary>Passes element types, or (inverted) all other elements; this stand-in has no element types.</summary>
    Public Class ElementIsElementTypeFilter
        Inherits ElementFilter
        Private ReadOnly inverted As Boolean

        Public Sub New(inverted As Boolean)
            Me.inverted = inverted
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Return e IsNot Nothing AndAlso inverted
        End Function
    End Class

    ''' <summary>Who owns an element of a workshared document.</summary>
    Public Enum CheckoutStatus
        OwnedByCurrentUser = 0
        OwnedByOtherUser = 1
        NotOwned = 2
    End Enum

    ''' <summary>Worksharing queries.</summary>
    Public NotInheritable Class WorksharingUtils
        Private Sub New()
        End Sub

        ''' <summary>Who owns the element (owner gets the user name); a document that is not workshared counts as the current user's.</summary>
        Public Shared Function GetCheckoutStatus(document As Document, elementId As ElementId, ByRef owner As String) As CheckoutStatus
            owner = ""
            If Not document.IsWorkshared Then Return CheckoutStatus.OwnedByCurrentUser
            document.Owners.TryGetValue(elementId, owner)
            If String.IsNullOrEmpty(owner) Then
                owner = ""
                Return CheckoutStatus.NotOwned
            End If
            Return If(owner = document.Application.Username, CheckoutStatus.OwnedByCurrentUser, CheckoutStatus.OwnedByOtherUser)
        End Function
    End Class

    ''' <summary>What to relinquish when synchronizing with central.</summary>
    Public Class RelinquishOptions
        ''' <summary>True relinquishes everything.</summary>
        Public Sub New(relinquishEverything As Boolean)
            CheckedOutElements = relinquishEverything
        End Sub
        ''' <summary>Whether the current user's elements are relinquished.</summary>
        Public Property CheckedOutElements As Boolean
    End Class

    ''' <summary>Options of a synchronization with central.</summary>
    Public Class SynchronizeWithCentralOptions
        Private relinquish As RelinquishOptions

        Public Sub SetRelinquishOptions(options As RelinquishOptions)
            relinquish = options
        End Sub

        Public Function GetRelinquishOptions() As RelinquishOptions
            Return relinquish
        End Function
    End Class

End Namespace
