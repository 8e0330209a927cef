' Stands in for Revit's API (Autodesk.Revit.DB.ExtensibleStorage): schemas, fields and entities.
' Schemas, as in Revit, live in one registry for the whole session.
Namespace Autodesk.Revit.DB.ExtensibleStorage

    Public Enum AccessLevel
        [Public] = 1
    End Enum

    Public Class Field
        Private vSchema As Schema
        Private vName As String
        Private vType As Type
        Friend Sub New(schema As Schema, b As FieldBuilder)
            vSchema = schema
            vName = b.Name
            vType = b.ValueType
        End Sub
        Public ReadOnly Property FieldName As String
            Get
                Return vName
            End Get
        End Property
        Public ReadOnly Property ValueType As Type
            Get
                Return vType
            End Get
        End Property
        Public ReadOnly Property Schema As Schema
            Get
                Return vSchema
            End Get
        End Property
    End Class

    Public Class FieldBuilder
        Friend Name As String
        Friend ValueType As Type
        Friend Sub New(name As String, valueType As Type)
            Me.Name = name
            Me.ValueType = valueType
        End Sub
    End Class

    ' Access levels are taken and not enforced.
    Public Class SchemaBuilder
        Private vGuid As Guid
        Private ReadOnly vFields As New List(Of FieldBuilder)
        Friend Name As String = ""

        Public Sub New(guid As Guid)
            vGuid = guid
        End Sub
        Public Function SetSchemaName(schemaName As String) As SchemaBuilder
            Name = schemaName
            Return Me
        End Function
        Public Function SetReadAccessLevel(readAccessLevel As AccessLevel) As SchemaBuilder
            Return Me
        End Function
        Public Function SetWriteAccessLevel(writeAccessLevel As AccessLevel) As SchemaBuilder
            Return Me
        End Function
        Public Function AddSimpleField(fieldName As String, fieldType As Type) As FieldBuilder
            If vFields.Any(Function(x) x.Name = fieldName) Then Throw New ArgumentException("A field named " & fieldName & " already exists.")
            ' Any Type is accepted here; Revit rejects value types it cannot store and field names
            ' that are not valid identifiers.
            Dim f As New FieldBuilder(fieldName, fieldType)
            vFields.Add(f)
            Return f
        End Function
        Public Function Finish() As Schema
            If Name = "" Then Throw New InvalidOperationException("The schema has no name.")
            ' The schema name is not passed on, so Schema here has no SchemaName, unlike Revit's.
            Return Schema.Register(New Schema(vGuid, vFields))
        End Function
    End Class

    Public Class Schema
        Private Shared ReadOnly vAll As New Dictionary(Of Guid, Schema)
        Private vGuid As Guid
        Private ReadOnly vFields As New List(Of Field)

        Friend Sub New(guid As Guid, fields As List(Of FieldBuilder))
            vGuid = guid
            For Each f In fields
                vFields.Add(New Field(Me, f))
            Next
        End Sub

        Friend Shared Function Register(s As Schema) As Schema
            SyncLock vAll
                If vAll.ContainsKey(s.GUID) Then Throw New InvalidOperationException("A schema with this GUID already exists.")
                vAll(s.GUID) = s
            End SyncLock
            Return s
        End Function

        Public Shared Function Lookup(guid As Guid) As Schema
            SyncLock vAll
                Dim s As Schema = Nothing
                vAll.TryGetValue(guid, s)
                Return s
            End SyncLock
        End Function

        Public ReadOnly Property GUID As Guid
            Get
                Return vGuid
            End Get
        End Property
        Public Function GetField(fieldName As String) As Field
            Return vFields.FirstOrDefault(Function(f) f.FieldName = fieldName)
        End Function
    End Class

    ''' Values of one schema's fields. Elements keep their own copy (SetEntity/GetEntity).
    Public Class Entity
        Private vSchema As Schema
        Private ReadOnly vValues As New Dictionary(Of String, Object)

        Public Sub New()
        End Sub
        Public Sub New(schema As Schema)
            If schema Is Nothing Then Throw New ArgumentNullException("schema")
            vSchema = schema
        End Sub

        Friend Function Copy() As Entity
            Dim e As New Entity With {.vSchema = vSchema}
            For Each kv In vValues
                e.vValues(kv.Key) = kv.Value
            Next
            Return e
        End Function

        Public ReadOnly Property Schema As Schema
            Get
                Return vSchema
            End Get
        End Property
        Public Function IsValid() As Boolean
            Return vSchema IsNot Nothing
        End Function

        Private Function CheckField(field As Field, valueType As Type) As String
            If Not IsValid() Then Throw New InvalidOperationException("The entity is not valid.")
            If field Is Nothing Then Throw New ArgumentNullException("field")
            If field.Schema IsNot vSchema Then Throw New ArgumentException("The field belongs to another schema.")
            If valueType IsNot field.ValueType Then Throw New ArgumentException("The field " & field.FieldName & " holds " & field.ValueType.Name & ", not " & valueType.Name & ".")
            Return field.FieldName
        End Function

        Public Sub [Set](Of FieldType)(field As Field, value As FieldType)
            vValues(CheckField(field, GetType(FieldType))) = value
        End Sub
        Public Function [Get](Of FieldType)(field As Field) As FieldType
            Dim v As Object = Nothing
            If vValues.TryGetValue(CheckField(field, GetType(FieldType)), v) Then Return CType(v, FieldType)
            If GetType(FieldType) Is GetType(String) Then Return CType(CObj(""), FieldType)
            Return Nothing
        End Function
    End Class

End Namespace
