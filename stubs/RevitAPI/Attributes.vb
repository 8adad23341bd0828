' Stand-in for Revit's API (Autodesk.Revit.Attributes: the attributes on external applications
' and commands), written for this project's tests. Only the members the add-in calls.
Namespace Autodesk.Revit.Attributes

    ''' <summary>How Revit wraps a command in transactions.</summary>
    Public Enum TransactionMode
        Manual = 1
        [ReadOnly] = 2
    End Enum

    ''' <summary>When Revit regenerates the model for a command.</summary>
    Public Enum RegenerationOption
        Manual = 1
    End Enum

    ''' <summary>What Revit writes into its journal for a command.</summary>
    Public Enum JournalingMode
        UsingCommandData = 0
        NoCommandData = 1
    End Enum

    ''' <summary>Declares the transaction mode of an external application or command.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute
        Inherits Attribute
        ''' <summary>Declares the mode.</summary>
        Public Sub New(mode As TransactionMode)
        End Sub
    End Class

    ''' <summary>Declares the regeneration option of an external application or command.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class RegenerationAttribute
        Inherits Attribute
        ''' <summary>Declares the option.</summary>
        Public Sub New(opt As RegenerationOption)
        End Sub
    End Class

    ''' <summary>Declares the journaling mode of an external command.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class JournalingAttribute
        Inherits Attribute
        ''' <summary>Declares the mode.</summary>
        Public Sub New(mode As JournalingMode)
        End Sub
    End Class

End Namespace
