' Stand-in for Revit's API (Autodesk.Revit.DB.ExtensibleStorage: schemas by GUID and the
' entities stored on elements), written for this project's tests. Plain and in memory.
Namespace Autodesk.Revit.DB.ExtensibleStorage

    ''' <summary>A data layout known to the session by its GUID.</summary>
    Public Class Schema
        Private Shared ReadOnly schemas As New Dictionary(Of Guid, Schema)
        Friend ReadOnly Fields As New List(Of Field)

        Friend Sub New(guid As Guid, name As String)
            Me.GUID = guid
            SchemaName = name
        End Sub

        ''' <summary>The schema's GUID.</summary>
        Public ReadOnly Property GUID As Guid
        ''' <summary>The schema's name.</summary>
        Public ReadOnly Property SchemaName As String

        ''' <summary>The schema with this GUID, or Nothing.</summary>
        Public Shared Function Lookup(guid As Guid) As Schema
            SyncLock schemas
                Dim s As Schema = Nothing
                schemas.TryGetValue(guid, s)
                Return s
            End SyncLock
        End Function

        ''' <summary>The field with this name, or Nothing.</summary>
        Public Function GetField(fieldName As String) As Field
            Return Fields.Find(Function(f) f.FieldName = fieldName)
        End Function

        Friend Shared Sub Add(schema As Schema)
            SyncLock schemas
                If schemas.ContainsKey(schema.GUID) Then Throw New InvalidOperationException("A schema with this GUID exists already.")
                schemas.Add(schema.GUID, schema)
            End SyncLock
        End Sub
    End Class

    ''' <summary>Builds a new schema.</summary>
    Public Class SchemaBuilder
        Private ReadOnly guid As Guid
        Private name As String = ""
        Private ReadOnly fields As New List(Of Field)

        Public Sub New(guid As Guid)
            Me.guid = guid
        End Sub

        Public Function SetSchemaName(schemaName As String) As SchemaBuilder
            name = schemaName
            Return Me
        End Function

        ''' <summary>Adds a field holding one value of the type.</summary>
        Public Function AddSimpleField(fieldName As String, fieldType As Type) As FieldBuilder
            fields.Add(New Field(fieldName, fieldType))
            Return New FieldBuilder()
        End Function

        ''' <summary>Registers the schema in the session; throws when its GUID is taken.</summary>
        Public Function Finish() As Schema
            Dim s As New Schema(guid, name)
            s.Fields.AddRange(fields)
            Schema.Add(s)
            Return s
        End Function
    End Class

    ''' <summary>Returned by SchemaBuilder.AddSimpleField.</summary>
    Public Class FieldBuilder
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>A named field of a schema.</summary>
    Public Class Field
        Friend ReadOnly ValueType As Type

        Friend Sub New(name As String, valueType As Type)
            FieldName = name
            Me.ValueType = valueType
        End Sub

        ''' <summary>The field's name.</summary>
        Public ReadOnly Property FieldName As String
    End Class

    ''' <summary>Values of one schema's fields, to be stored on an element.</summary>
    Public Class Entity
        Friend ReadOnly Values As Dictionary(Of String, Object)

        ''' <summary>An empty entity of the schema.</summary>
        Public Sub New(schema As Schema)
            Me.New(schema, New Dictionary(Of String, Object))
        End Sub

        ''' <summary>The invalid entity an element returns when it stores none.</summary>
        Friend Sub New()
        End Sub

        Friend Sub New(schema As Schema, values As Dictionary(Of String, Object))
            Me.Schema = schema
            Me.Values = values
        End Sub

        ''' <summary>The entity's schema (Nothing when invalid).</summary>
        Public ReadOnly Property Schema As Schema

        ''' <summary>False for the entity of an element that stores none.</summary>
        Public Function IsValid() As Boolean
            Return Schema IsNot Nothing
        End Function

        Public Sub [Set](Of T)(fieldName As String, value As T)
            [Set](If(IsValid(), Schema.GetField(fieldName), Nothing), value)
        End Sub

        ''' <summary>Sets a field; the value must be of the field's type.</summary>
        Public Sub [Set](Of T)(field As Field, value As T)
            CheckField(field)
            If GetType(T) IsNot field.ValueType Then Throw New ArgumentException("The value's type does not match the field.")
            Values(field.FieldName) = value
        End Sub

        Public Function [Get](Of T)(fieldName As String) As T
            Return [Get](Of T)(If(IsValid(), Schema.GetField(fieldName), Nothing))
        End Function

        ''' <summary>The field's value; the type's default when never set.</summary>
        Public Function [Get](Of T)(field As Field) As T
            CheckField(field)
            Dim v As Object = Nothing
            If Values.TryGetValue(field.FieldName, v) Then Return CType(v, T)
            Return Nothing
        End Function

        Private Sub CheckField(field As Field)
            If Not IsValid() Then Throw New InvalidOperationException("The entity is not valid.")
            If field Is Nothing OrElse Not Schema.Fields.Contains(field) Then Throw New ArgumentException("The field does not belong to the entity's schema.")
        End Sub
    End Class

End Namespace
