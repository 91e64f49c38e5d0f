' Stands in for the host's API (ArcObjects): fields, geometry definitions, the field checker and
' query and spatial filters.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' Provides plain holders for geometry definitions, fields, field lists, a table-name checker
    ''' and query and spatial filters. Each class's edit interface (the members ending in _2, and
    ''' the Fields edit members) writes the same private field that its read interface returns, so a
    ''' value set through one is at once visible through the other. Fields keeps one list that both
    ''' the read and edit views share. The checker applies one fixed set of naming rules. The
    ''' filters only store what they are given, with no query behind them.
    ''' </summary>
    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        Friend m_type As esriGeometryType, m_hasZ As Boolean, m_hasM As Boolean, m_sr As ISpatialReference
        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometryDef.GeometryType
            Get
                Return m_type
            End Get
        End Property
        Public ReadOnly Property HasZ() As Boolean Implements IGeometryDef.HasZ
            Get
                Return m_hasZ
            End Get
        End Property
        Public ReadOnly Property HasM() As Boolean Implements IGeometryDef.HasM
            Get
                Return m_hasM
            End Get
        End Property
        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IGeometryDef.SpatialReference
            Get
                Return m_sr
            End Get
        End Property
        Public WriteOnly Property GeometryType_2() As esriGeometryType Implements IGeometryDefEdit.GeometryType_2
            Set(ByVal v As esriGeometryType)
                m_type = v
            End Set
        End Property
        Public WriteOnly Property HasZ_2() As Boolean Implements IGeometryDefEdit.HasZ_2
            Set(ByVal v As Boolean)
                m_hasZ = v
            End Set
        End Property
        Public WriteOnly Property HasM_2() As Boolean Implements IGeometryDefEdit.HasM_2
            Set(ByVal v As Boolean)
                m_hasM = v
            End Set
        End Property
        Public WriteOnly Property SpatialReference_2() As ISpatialReference Implements IGeometryDefEdit.SpatialReference_2
            Set(ByVal v As ISpatialReference)
                m_sr = v
            End Set
        End Property
    End Class

    Public Class Field
        Implements IField, IFieldEdit, IClone
        Friend m_name As String = "", m_type As esriFieldType = esriFieldType.esriFieldTypeString
        Friend m_length As Integer, m_scale As Integer, m_geometryDef As IGeometryDef
        Public Property Name() As String Implements IField.Name, IFieldEdit.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public ReadOnly Property Type() As esriFieldType Implements IField.Type
            Get
                Return m_type
            End Get
        End Property
        Public ReadOnly Property Length() As Integer Implements IField.Length
            Get
                Return m_length
            End Get
        End Property
        Public ReadOnly Property Scale() As Integer Implements IField.Scale
            Get
                Return m_scale
            End Get
        End Property
        Public ReadOnly Property GeometryDef() As IGeometryDef Implements IField.GeometryDef
            Get
                Return m_geometryDef
            End Get
        End Property
        Public WriteOnly Property Type_2() As esriFieldType Implements IFieldEdit.Type_2
            Set(ByVal v As esriFieldType)
                m_type = v
            End Set
        End Property
        Public WriteOnly Property Length_2() As Integer Implements IFieldEdit.Length_2
            Set(ByVal v As Integer)
                m_length = v
            End Set
        End Property
        Public WriteOnly Property Scale_2() As Integer Implements IFieldEdit.Scale_2
            Set(ByVal v As Integer)
                m_scale = v
            End Set
        End Property
        Public WriteOnly Property GeometryDef_2() As IGeometryDef Implements IFieldEdit.GeometryDef_2
            Set(ByVal v As IGeometryDef)
                m_geometryDef = v
            End Set
        End Property
        Public Function Clone() As IClone Implements IClone.Clone
            Return DirectCast(MemberwiseClone(), Field)
        End Function
    End Class

    Public Class Fields
        Implements IFields, IFieldsEdit
        Friend ReadOnly List As New List(Of IField)
        Public ReadOnly Property FieldCount() As Integer Implements IFields.FieldCount
            Get
                Return List.Count
            End Get
        End Property
        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return List(Index)
            End Get
        End Property
        ''' <summary>The index of the field of that name (any case), -1 when there is none.</summary>
        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            Return List.FindIndex(Function(f) f IsNot Nothing AndAlso String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function
        ''' <summary>
        ''' Setting the count pads the list with Nothing or cuts it from the end, and a padded slot
        ''' stays Nothing until FieldEdit fills it; Field returns those empty slots and FindField
        ''' passes over them.
        ''' </summary>
        Private Property FieldCountEdit() As Integer Implements IFieldsEdit.FieldCount
            Get
                Return List.Count
            End Get
            Set(ByVal v As Integer)
                While List.Count < v : List.Add(Nothing) : End While
                If List.Count > v Then List.RemoveRange(v, List.Count - v)
            End Set
        End Property
        Private Property FieldEdit(ByVal Index As Integer) As IField Implements IFieldsEdit.Field
            Get
                Return List(Index)
            End Get
            Set(ByVal v As IField)
                List(Index) = v
            End Set
        End Property
        Public Sub AddField(ByVal f As IField) Implements IFieldsEdit.AddField
            List.Add(f)
        End Sub
    End Class

    ''' <summary>
    ''' Table-name rules of a folder workspace: letters, digits and underscores only, a letter
    ''' first, no SQL reserved word. The result is the sum of the esriTableNameErrorType flags found.
    ''' </summary>
    Public Class FieldCheckerClass
        Implements IFieldChecker
        ''' <summary>
        ''' This fixed list is the only reserved-word check here, not the reserved words of any
        ''' particular database.
        ''' </summary>
        Private Shared ReadOnly Reserved As String() = {"ADD", "ALTER", "AND", "BETWEEN", "BY", "COLUMN", "CREATE", "DELETE", "DROP", _
            "EXISTS", "FOR", "FROM", "GROUP", "IN", "INSERT", "INTO", "IS", "LIKE", "NOT", "NULL", "OR", "ORDER", "SELECT", _
            "SET", "TABLE", "UPDATE", "VALUES", "WHERE"}
        Private m_ws As IWorkspace
        ''' <summary>
        ''' The workspace given here is stored but never read. ValidateTableName applies the same
        ''' fixed character, first-letter and reserved-word rules whatever workspace is set, whereas
        ''' the library's checker takes its naming rules from the workspace.
        ''' </summary>
        Public WriteOnly Property ValidateWorkspace() As IWorkspace Implements IFieldChecker.ValidateWorkspace
            Set(ByVal v As IWorkspace)
                m_ws = v
            End Set
        End Property
        Public Function ValidateTableName(ByVal TableName As String, ByRef fixedName As String) As Integer Implements IFieldChecker.ValidateTableName
            Dim err As Integer = 0
            Dim chars = (If(TableName, "")).Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c, c, "_"c)).ToArray()
            fixedName = New String(chars)
            If fixedName <> TableName Then err += 2
            If fixedName.Length = 0 OrElse Not Char.IsLetter(fixedName(0)) Then
                fixedName = "T" & fixedName : err += 4
            End If
            If Reserved.Contains(fixedName.ToUpperInvariant()) Then
                fixedName &= "_" : err += 1
            End If
            Return err
        End Function
    End Class

    Public Class QueryFilter
        Implements IQueryFilter2
        Private m_where As String = ""
        Private ReadOnly m_outSr As New Dictionary(Of String, ISpatialReference)(StringComparer.OrdinalIgnoreCase)
        Public Property WhereClause() As String Implements IQueryFilter.WhereClause
            Get
                Return m_where
            End Get
            Set(ByVal v As String)
                m_where = v
            End Set
        End Property
        Public Property OutputSpatialReference(ByVal FieldName As String) As ISpatialReference Implements IQueryFilter.OutputSpatialReference
            Get
                Dim sr As ISpatialReference = Nothing
                m_outSr.TryGetValue(If(FieldName, ""), sr)
                Return sr
            End Get
            Set(ByVal v As ISpatialReference)
                m_outSr(If(FieldName, "")) = v
            End Set
        End Property
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter
        Private m_geometry As IGeometry, m_field As String = "", m_rel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects
        Public Property Geometry() As IGeometry Implements ISpatialFilter.Geometry
            Get
                Return m_geometry
            End Get
            Set(ByVal v As IGeometry)
                m_geometry = v
            End Set
        End Property
        Public Property GeometryField() As String Implements ISpatialFilter.GeometryField
            Get
                Return m_field
            End Get
            Set(ByVal v As String)
                m_field = v
            End Set
        End Property
        Public Property SpatialRel() As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel
            Get
                Return m_rel
            End Get
            Set(ByVal v As esriSpatialRelEnum)
                m_rel = v
            End Set
        End Property
    End Class
End Namespace
