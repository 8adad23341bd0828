''' <summary>
''' The external resource server that serves the linked specification's keynotes to Revit's
''' keynote table.
''' </summary>
Public Class ExtKNServer
End Class
