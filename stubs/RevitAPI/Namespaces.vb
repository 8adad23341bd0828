' Stand-in for Revit's API (the namespaces the add-in imports but takes nothing from:
' Autodesk.Revit.Creation, Autodesk.Revit.DB.Plumbing, Autodesk.Revit.DB.Visual), written for
' this project's tests. Each holds only a NamespaceDoc marker so that the imports resolve.
Namespace Autodesk.Revit.Creation
    ''' <summary>Marks the namespace; nothing of it is used.</summary>
    Public NotInheritable Class NamespaceDoc
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Plumbing
    ''' <summary>Marks the namespace; nothing of it is used.</summary>
    Public NotInheritable Class NamespaceDoc
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Visual
    ''' <summary>Marks the namespace; nothing of it is used.</summary>
    Public NotInheritable Class NamespaceDoc
        Private Sub New()
        End Sub
    End Class
End Namespace
