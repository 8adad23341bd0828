' Stand-in for Revit's API (Autodesk.Revit.DB: transactions and updaters), written for this
' project's tests. Commit runs the registered updaters whose triggers match what was added or
' modified; changes made by updaters do not trigger updaters again.
Namespace Autodesk.Revit.DB

    ''' <summary>The state of a transaction.</summary>
    Public Enum TransactionStatus
        Uninitialized = 0
        Started = 1
        RolledBack = 2
        Committed = 3
    End Enum

    ''' <summary>A set of model changes that is committed or rolled back as a whole; one may be open per document.</summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly doc As Document

        Public Sub New(document As Document, name As String)
            doc = document
        End Sub

        ''' <summary>Opens the transaction; throws when one is already open in the document.</summary>
        Public Function Start() As TransactionStatus
            If doc.OpenTransaction IsNot Nothing Then Throw New InvalidOperationException("Starting a transaction is not permitted while another transaction is open in the document.")
            doc.ClearChanges()
            doc.OpenTransaction = Me
            Return TransactionStatus.Started
        End Function

        ''' <summary>Runs the matching updaters, then keeps the changes.</summary>
        Public Function Commit() As TransactionStatus
            RequireOpen()
            UpdaterRegistry.RunUpdaters(doc)
            doc.ClearChanges()
            doc.OpenTransaction = Nothing
            Return TransactionStatus.Committed
        End Function

        ''' <summary>Undoes the changes made since Start.</summary>
        Public Function RollBack() As TransactionStatus
            RequireOpen()
            doc.UndoTo(0)
            doc.ClearChanges()
            doc.OpenTransaction = Nothing
            Return TransactionStatus.RolledBack
        End Function

        ''' <summary>Rolls back a transaction left open.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If doc.OpenTransaction Is Me Then RollBack()
        End Sub

        Private Sub RequireOpen()
            If doc.OpenTransaction IsNot Me Then Throw New InvalidOperationException("The transaction has not been started.")
        End Sub
    End Class

    ''' <summary>A part of the open transaction that can be rolled back on its own.</summary>
    Public Class SubTransaction
        Implements IDisposable
        Private ReadOnly doc As Document
        Private mark As Integer = -1

        Public Sub New(document As Document)
            doc = document
        End Sub

        ''' <summary>Opens the sub-transaction; needs an open transaction.</summary>
        Public Function Start() As TransactionStatus
            If doc.OpenTransaction Is Nothing Then Throw New InvalidOperationException("A sub-transaction needs an open transaction.")
            mark = doc.UndoLog.Count
            Return TransactionStatus.Started
        End Function

        ''' <summary>Keeps the changes as part of the open transaction.</summary>
        Public Function Commit() As TransactionStatus
            If mark < 0 Then Throw New InvalidOperationException("The sub-transaction has not been started.")
            mark = -1
            Return TransactionStatus.Committed
        End Function

        ''' <summary>Undoes the changes made since Start.</summary>
        Public Function RollBack() As TransactionStatus
            If mark < 0 Then Throw New InvalidOperationException("The sub-transaction has not been started.")
            doc.UndoTo(mark)
            mark = -1
            Return TransactionStatus.RolledBack
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If mark >= 0 Then RollBack()
        End Sub
    End Class

    ''' <summary>The order in which updaters run.</summary>
    Public Enum ChangePriority
        FreeStandingComponents = 4
        Annotations = 9
    End Enum

    ''' <summary>The kind of change a trigger reacts to.</summary>
    Public Class ChangeType
        Friend Shared ReadOnly Addition As New ChangeType()
        Friend Shared ReadOnly Modification As New ChangeType()
        Private Sub New()
        End Sub
    End Class

    ''' <summary>Identifies an add-in.</summary>
    Public Class AddInId
        Private ReadOnly id As Guid
        Public Sub New(id As Guid)
            Me.id = id
        End Sub
        Public Function GetGUID() As Guid
            Return id
        End Function
    End Class

    ''' <summary>Identifies an updater: its add-in and its own GUID.</summary>
    Public Class UpdaterId
        Private ReadOnly addIn As AddInId
        Private ReadOnly id As Guid

        Public Sub New(addInId As AddInId, updaterGuid As Guid)
            addIn = addInId
            id = updaterGuid
        End Sub

        Public Function GetAddInId() As AddInId
            Return addIn
        End Function

        Public Function GetGUID() As Guid
            Return id
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, UpdaterId)
            Return other IsNot Nothing AndAlso other.id = id AndAlso other.addIn.GetGUID() = addIn.GetGUID()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return id.GetHashCode()
        End Function
    End Class

    ''' <summary>Code that Revit runs when a transaction that changed matching elements commits.</summary>
    Public Interface IUpdater
        Sub Execute(data As UpdaterData)
        Function GetAdditionalInformation() As String
        Function GetChangePriority() As ChangePriority
        Function GetUpdaterId() As UpdaterId
        Function GetUpdaterName() As String
    End Interface

    ''' <summary>What an updater is told: the document and the matching ids.</summary>
    Public Class UpdaterData
        Private ReadOnly doc As Document
        Private ReadOnly added As ICollection(Of ElementId)
        Private ReadOnly modified As ICollection(Of ElementId)

        Friend Sub New(doc As Document, added As ICollection(Of ElementId), modified As ICollection(Of ElementId))
            Me.doc = doc
            Me.added = added
            Me.modified = modified
        End Sub

        Public Function GetDocument() As Document
            Return doc
        End Function

        ''' <summary>The matching elements added in the transaction.</summary>
        Public Function GetAddedElementIds() As ICollection(Of ElementId)
            Return added
        End Function

        ''' <summary>The matching existing elements changed in the transaction.</summary>
        Public Function GetModifiedElementIds() As ICollection(Of ElementId)
            Return modified
        End Function
    End Class

    ''' <summary>The session's updaters and their triggers.</summary>
    Public NotInheritable Class UpdaterRegistry
        Private Class Registration
            Public Updater As IUpdater
            Public IsOptional As Boolean
            Public ReadOnly Triggers As New List(Of KeyValuePair(Of ElementFilter, ChangeType))
        End Class

        Private Shared ReadOnly registrations As New List(Of Registration)

        Private Sub New()
        End Sub

        Public Shared Function IsUpdaterRegistered(id As UpdaterId) As Boolean
            Return Find(id) IsNot Nothing
        End Function

        ''' <summary>Registers an updater; throws when its id is registered already.</summary>
        Public Shared Sub RegisterUpdater(updater As IUpdater, isOptional As Boolean)
            If IsUpdaterRegistered(updater.GetUpdaterId()) Then Throw New ArgumentException("The updater is already registered.")
            registrations.Add(New Registration With {.Updater = updater, .IsOptional = isOptional})
        End Sub

        Public Shared Sub SetIsUpdaterOptional(id As UpdaterId, isOptional As Boolean)
            Registered(id).IsOptional = isOptional
        End Sub

        ''' <summary>Runs the updater when elements passing the filter change in the given way.</summary>
        Public Shared Sub AddTrigger(id As UpdaterId, filter As ElementFilter, change As ChangeType)
            Registered(id).Triggers.Add(New KeyValuePair(Of ElementFilter, ChangeType)(filter, change))
        End Sub

        Private Shared Function Find(id As UpdaterId) As Registration
            Return registrations.Find(Function(r) r.Updater.GetUpdaterId().Equals(id))
        End Function

        Private Shared Function Registered(id As UpdaterId) As Registration
            Dim r = Find(id)
            If r Is Nothing Then Throw New ArgumentException("The updater is not registered.")
            Return r
        End Function

        ''' <summary>Runs, by priority, each updater with matching added or modified elements.</summary>
        Friend Shared Sub RunUpdaters(doc As Document)
            If doc.AddedIds.Count = 0 AndAlso doc.ModifiedIds.Count = 0 Then Return
            Dim added = doc.AddedIds.ToList()
            Dim modified = doc.ModifiedIds.ToList()
            doc.RunningUpdaters = True
            Try
                For Each r In registrations.OrderBy(Function(x) x.Updater.GetChangePriority()).ToList()
                    Dim matches = Function(ids As List(Of ElementId), change As ChangeType) ids.Where(
                        Function(id) r.Triggers.Any(Function(t) t.Value Is change AndAlso t.Key.Passes(doc.GetElement(id)))).ToList()
                    Dim a = matches(added, ChangeType.Addition)
                    Dim m = matches(modified, ChangeType.Modification)
                    If a.Count = 0 AndAlso m.Count = 0 Then Continue For
                    Try
                        r.Updater.Execute(New UpdaterData(doc, a, m))
                    Catch ex As Exception
                        Console.Error.WriteLine("Updater " & r.Updater.GetUpdaterName() & " failed: " & ex.ToString())
                    End Try
                Next
            Finally
                doc.RunningUpdaters = False
            End Try
        End Sub
    End Class

End Namespace
