' Stand-in for Revit's API (Autodesk.Revit.DB.Events: the arguments of the application's
' document events), written for this project's tests.
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.DB.Events

    ''' <summary>Arguments of an event that happened to a document.</summary>
    Public Class RevitAPIPostDocEventArgs
        Inherits EventArgs
        ''' <summary>The document the event is about.</summary>
        Public ReadOnly Property Document As Document
        Friend Sub New(doc As Document)
            Document = doc
        End Sub
    End Class

    ''' <summary>Revit has finished starting.</summary>
    Public Class ApplicationInitializedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>A file is about to be opened.</summary>
    Public Class DocumentOpeningEventArgs
        Inherits EventArgs
        ''' <summary>The file being opened.</summary>
        Public ReadOnly Property PathName As String
        Friend Sub New(pathName As String)
            Me.PathName = pathName
        End Sub
    End Class

    ''' <summary>A document has been opened.</summary>
    Public Class DocumentOpenedEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    ''' <summary>A new document has been created.</summary>
    Public Class DocumentCreatedEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    ''' <summary>A document has been saved.</summary>
    Public Class DocumentSavedEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    ''' <summary>A document is about to synchronize with central; handlers may change the options.</summary>
    Public Class DocumentSynchronizingWithCentralEventArgs
        Inherits RevitAPIPostDocEventArgs
        ''' <summary>The synchronization options, which the handlers may change.</summary>
        Public ReadOnly Property Options As SynchronizeWithCentralOptions
        Friend Sub New(doc As Document, options As SynchronizeWithCentralOptions)
            MyBase.New(doc)
            Me.Options = options
        End Sub
    End Class

    ''' <summary>A document has synchronized with central.</summary>
    Public Class DocumentSynchronizedWithCentralEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    ''' <summary>A document is about to print (the add-in declares a handler; nothing raises it here).</summary>
    Public Class DocumentPrintingEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    ''' <summary>A document has printed (the add-in declares a handler; nothing raises it here).</summary>
    Public Class DocumentPrintedEventArgs
        Inherits RevitAPIPostDocEventArgs
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

End Namespace
