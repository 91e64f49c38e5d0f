' Stands in for the host's API (ArcObjects): shapefile folders as feature workspaces. A feature
' class is a shapefile (geometry with Z, dBASE attributes), read and written through
' NetTopologySuite.IO.Esri.Shapefile; its spatial reference is the .prj beside it.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Nts = NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields

Namespace ESRI.ArcGIS.DataSourcesFile

    <ProgId("esriDataSourcesFile.ShapefileWorkspaceFactory")> _
    Public Class ShapefileWorkspaceFactory
        Inherits FolderWorkspaceFactory
        Protected Overrides Function OpenFolder(ByVal folder As String) As IWorkspace
            Return New ShapefileWorkspace(folder)
        End Function
    End Class

    Public Class ShapefileWorkspace
        Inherits FolderWorkspace
        Implements IFeatureWorkspace
        Private Shared ReadOnly Parts As String() = {".shp", ".shx", ".dbf", ".prj", ".cpg", ".sbn", ".sbx"}

        Public Sub New(ByVal folder As String)
            MyBase.New(folder)
        End Sub
        Protected Overrides ReadOnly Property DatasetType() As esriDatasetType
            Get
                Return esriDatasetType.esriDTFeatureClass
            End Get
        End Property
        Protected Overrides Function ListNames() As IEnumerable(Of String)
            Return Directory.GetFiles(PathName, "*.shp").Select(Function(f) IO.Path.GetFileNameWithoutExtension(f))
        End Function
        Protected Overrides Sub DeleteDataset(ByVal name As String)
            ShapefileFeatureClass.WritePending(ShpBase(name), False)
            For Each ext In Parts
                If File.Exists(ShpBase(name) & ext) Then File.Delete(ShpBase(name) & ext)
            Next
        End Sub
        Private Function ShpBase(ByVal name As String) As String
            Return Child(If(name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase), name.Substring(0, name.Length - 4), name))
        End Function

        Public Function OpenFeatureClass(ByVal Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            ShapefileFeatureClass.WritePending(ShpBase(Name), True)
            If Not File.Exists(ShpBase(Name) & ".shp") Then Throw New COMException("Feature class not found: " & Name)
            Return New ShapefileFeatureClass(Me, ShpBase(Name))
        End Function

        ''' <summary>A new, empty shapefile with the given fields (the geometry field gives its type).</summary>
        Public Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, _
                                           ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            If File.Exists(ShpBase(Name) & ".shp") Then Throw New COMException("Feature class already exists: " & Name)
            Dim fc As New ShapefileFeatureClass(Me, ShpBase(Name), Fields)
            fc.Save()
            Return fc
        End Function
    End Class

    ''' <summary>One record: its shape and a value for every field of the class (FID and Shape included).</summary>
    Public Class ShapefileFeature
        Implements IFeature, IFeatureBuffer
        Friend m_oid As Integer = -1, m_shape As IGeometry, Values As Object()
        Public ReadOnly Property OID() As Integer Implements IFeature.OID
            Get
                Return m_oid
            End Get
        End Property
        Public Property Shape() As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Return m_shape
            End Get
            Set(ByVal v As IGeometry)
                m_shape = v
            End Set
        End Property
        Public Property Value(ByVal Index As Integer) As Object Implements IFeature.Value, IFeatureBuffer.Value
            Get
                Return If(Index = 1, m_shape, If(Index = 0, CObj(m_oid), Values(Index)))
            End Get
            Set(ByVal v As Object)
                If Index = 1 Then m_shape = v Else Values(Index) = v
            End Set
        End Property
    End Class

    Friend Class ShapefileCursor
        Implements IFeatureCursor
        Private ReadOnly m_fc As ShapefileFeatureClass, m_rows As List(Of ShapefileFeature), m_buffered As Boolean
        Private m_pos As Integer
        Public Sub New(ByVal fc As ShapefileFeatureClass, ByVal rows As IEnumerable(Of ShapefileFeature), Optional ByVal buffered As Boolean = False)
            m_fc = fc : m_rows = rows.ToList() : m_buffered = buffered
        End Sub
        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_pos >= m_rows.Count Then Return Nothing
            m_pos += 1
            Return m_rows(m_pos - 1)
        End Function
        ''' <summary>
        ''' Adds a copy of the buffer as a new record and writes the shapefile; a buffering cursor
        ''' writes it on Flush (or when the class is opened or deleted again, or at exit).
        ''' </summary>
        Public Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Dim b = DirectCast(buffer, ShapefileFeature)
            Dim row As New ShapefileFeature With {.m_oid = m_fc.Rows.Count, .m_shape = b.m_shape, .Values = CType(b.Values.Clone(), Object())}
            m_fc.Rows.Add(row)
            If m_buffered Then m_fc.MarkPending() Else m_fc.Save()
            Return row.m_oid
        End Function
        ''' <summary>Writes the shapefile with the record's new values (records are read live).</summary>
        Public Sub UpdateFeature(ByVal feature As IFeature) Implements IFeatureCursor.UpdateFeature
            ' The feature argument is not used, because the record was already changed in place;
            ' the stub rewrites all of the class's files, while ArcObjects writes only that row.
            m_fc.Save()
        End Sub
        Public Sub Flush() Implements IFeatureCursor.Flush
            m_fc.Save()
        End Sub
    End Class

    Public Class ShapefileFeatureClass
        Implements IFeatureClass, IDataset, IGeoDataset
        Private ReadOnly m_ws As ShapefileWorkspace, m_base As String
        Private ReadOnly m_fields As New Fields
        Private m_sr As ISpatialReference
        Friend ReadOnly Rows As New List(Of ShapefileFeature)

        ''' <summary>Reads the shapefile at base & ".shp" with its .dbf and .prj.</summary>
        Friend Sub New(ByVal ws As ShapefileWorkspace, ByVal base As String)
            m_ws = ws : m_base = base
            m_sr = SpatialReferences.FromPrj(base & ".prj")
            Using r = Shapefile.OpenRead(base & ".shp")
                Dim t = r.ShapeType.ToString()
                AddSystemFields(Kind(r.ShapeType), t.Contains("ZM"), t.EndsWith("M") AndAlso Not t.Contains("ZM"))
                For Each f As DbfField In r.Fields
                    m_fields.List.Add(New Field With {.m_name = f.Name, .m_type = FieldType(f), .m_length = f.Length, .m_scale = f.NumericScale})
                Next
                Dim deleted As Boolean
                While r.Read(deleted)
                    If deleted Then Continue While
                    Dim row As New ShapefileFeature With {.m_oid = Rows.Count, .Values = New Object(m_fields.FieldCount - 1) {}}
                    row.m_shape = NtsGeometry.FromNts(r.Geometry, m_sr)
                    For i = 0 To r.Fields.Count - 1
                        row.Values(i + 2) = r.Fields(i).Value
                    Next
                    Rows.Add(row)
                End While
            End Using
        End Sub

        ''' <summary>A new class with the given fields; FID and Shape come first as in every shapefile.</summary>
        Friend Sub New(ByVal ws As ShapefileWorkspace, ByVal base As String, ByVal fields As IFields)
            m_ws = ws : m_base = base
            Dim geomDef As IGeometryDef = Nothing
            For i = 0 To fields.FieldCount - 1
                If fields.Field(i).Type = esriFieldType.esriFieldTypeGeometry Then geomDef = fields.Field(i).GeometryDef
            Next
            m_sr = If(geomDef Is Nothing, Nothing, geomDef.SpatialReference)
            If m_sr Is Nothing Then m_sr = New UnknownCoordinateSystem
            AddSystemFields(If(geomDef Is Nothing, esriGeometryType.esriGeometryPoint, geomDef.GeometryType), _
                            geomDef IsNot Nothing AndAlso geomDef.HasZ, geomDef IsNot Nothing AndAlso geomDef.HasM)
            For i = 0 To fields.FieldCount - 1
                Dim f = fields.Field(i)
                If f.Type <> esriFieldType.esriFieldTypeGeometry AndAlso f.Type <> esriFieldType.esriFieldTypeOID Then
                    m_fields.List.Add(New Field With {.m_name = Left(f.Name, 10), .m_type = f.Type, .m_length = f.Length, .m_scale = f.Scale})
                End If
            Next
            ' A dBASE table needs a column: like the host, a class without attributes gets "Id".
            If m_fields.FieldCount = 2 Then m_fields.List.Add(New Field With {.m_name = "Id", .m_type = esriFieldType.esriFieldTypeInteger, .m_length = 9})
        End Sub

        Private Sub AddSystemFields(ByVal kind As esriGeometryType, ByVal hasZ As Boolean, ByVal hasM As Boolean)
            m_fields.List.Add(New Field With {.m_name = "FID", .m_type = esriFieldType.esriFieldTypeOID, .m_length = 4})
            Dim gd As New GeometryDef With {.m_type = kind, .m_hasZ = hasZ, .m_hasM = hasM, .m_sr = m_sr}
            m_fields.List.Add(New Field With {.m_name = "Shape", .m_type = esriFieldType.esriFieldTypeGeometry, .m_geometryDef = gd})
        End Sub

        Private Shared Function Kind(ByVal t As ShapeType) As esriGeometryType
            Dim s = t.ToString()
            If s.StartsWith("MultiPoint") Then Return esriGeometryType.esriGeometryMultipoint
            If s.StartsWith("Point") Then Return esriGeometryType.esriGeometryPoint
            If s.StartsWith("PolyLine") Then Return esriGeometryType.esriGeometryPolyline
            If s.StartsWith("Polygon") Then Return esriGeometryType.esriGeometryPolygon
            If s = "MultiPatch" Then Return esriGeometryType.esriGeometryMultiPatch
            Return esriGeometryType.esriGeometryNull
        End Function

        Private Shared Function FieldType(ByVal f As DbfField) As esriFieldType
            Select Case f.FieldType
                Case DbfType.Date : Return esriFieldType.esriFieldTypeDate
                Case DbfType.Float : Return esriFieldType.esriFieldTypeDouble
                Case DbfType.Numeric
                    If f.NumericScale > 0 OrElse f.Length > 9 Then Return esriFieldType.esriFieldTypeDouble
                    Return If(f.Length <= 4, esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger)
                Case Else : Return esriFieldType.esriFieldTypeString
            End Select
        End Function

        Private Shared Function DbfFieldOf(ByVal f As IField) As DbfField
            Select Case f.Type
                Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger
                    Return New DbfNumericInt32Field(f.Name, If(f.Type = esriFieldType.esriFieldTypeSmallInteger, 4, 9))
                Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble
                    Return New DbfNumericDoubleField(f.Name, 19, If(f.Scale > 0, f.Scale, 11))
                Case esriFieldType.esriFieldTypeDate
                    Return New DbfDateField(f.Name, 8)
                Case Else
                    Return New DbfCharacterField(f.Name, If(f.Length > 0, Math.Min(f.Length, 254), 50))
            End Select
        End Function

        ''' <summary>Classes with buffered records not written yet; they are written at exit at the latest.</summary>
        Private Shared ReadOnly Pending As New List(Of ShapefileFeatureClass)

        Shared Sub New()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() WritePending(Nothing, True)
        End Sub

        Friend Sub MarkPending()
            SyncLock Pending
                If Not Pending.Contains(Me) Then Pending.Add(Me)
            End SyncLock
        End Sub

        ''' <summary>Writes (or, before a delete, drops) the pending records of the class at base (all for Nothing).</summary>
        Friend Shared Sub WritePending(ByVal base As String, ByVal write As Boolean)
            Dim due As List(Of ShapefileFeatureClass)
            SyncLock Pending
                due = Pending.Where(Function(fc) base Is Nothing OrElse String.Equals(fc.m_base, base, StringComparison.OrdinalIgnoreCase)).ToList()
                Pending.RemoveAll(Function(fc) due.Contains(fc))
            End SyncLock
            If write Then due.ForEach(Sub(fc) fc.Save())
        End Sub

        ''' <summary>Writes the records to the .shp, .shx and .dbf and the reference to the .prj.</summary>
        Friend Sub Save()
            SyncLock Pending
                Pending.Remove(Me)
            End SyncLock
            Dim gd = m_fields.Field(1).GeometryDef
            Dim dbf = Enumerable.Range(2, m_fields.FieldCount - 2).Select(Function(i) DbfFieldOf(m_fields.Field(i))).ToArray()
            Dim opts As New Shapefiles.Writers.ShapefileWriterOptions(NtsGeometry.ShapeTypeOf(gd), dbf)
            Using w = Shapefile.OpenWrite(m_base & ".shp", opts)
                For Each row In Rows
                    w.Geometry = NtsGeometry.ToNts(row.m_shape, gd.HasZ)
                    For i = 0 To dbf.Length - 1
                        dbf(i).Value = ConvertValue(dbf(i), row.Values(i + 2))
                    Next
                    w.Write()
                Next
            End Using
            Dim wkt = SpatialReferences.WktOf(m_sr)
            If wkt <> "" Then File.WriteAllText(m_base & ".prj", wkt) Else If File.Exists(m_base & ".prj") Then File.Delete(m_base & ".prj")
        End Sub

        Private Shared Function ConvertValue(ByVal f As DbfField, ByVal v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
            If TypeOf f Is DbfNumericInt32Field Then Return CInt(v)
            If TypeOf f Is DbfNumericDoubleField Then Return CDbl(v)
            If TypeOf f Is DbfDateField Then Return CDate(v)
            Return CStr(v)
        End Function

        Private Function Matches(ByVal row As ShapefileFeature, ByVal filter As IQueryFilter) As Boolean
            If filter Is Nothing Then Return True
            ' Any non-empty where clause throws in this stub; ArcObjects uses it as an SQL
            ' expression to filter the records.
            If Not String.IsNullOrEmpty(filter.WhereClause) Then Throw New NotSupportedException("Where clauses are not supported by the stand-in: " & filter.WhereClause)
            Dim sf = TryCast(filter, ISpatialFilter)
            If sf Is Nothing OrElse sf.Geometry Is Nothing Then Return True
            If row.m_shape Is Nothing Then Return False
            Return NtsGeometry.Relate(row.m_shape, sf.Geometry, sf.SpatialRel)
        End Function

        Public ReadOnly Property AliasName() As String Implements IFeatureClass.AliasName
            Get
                Return IO.Path.GetFileName(m_base)
            End Get
        End Property
        Public ReadOnly Property Fields() As IFields Implements IFeatureClass.Fields
            Get
                Return m_fields
            End Get
        End Property
        Public Function FindField(ByVal Name As String) As Integer Implements IFeatureClass.FindField
            Return m_fields.FindField(Name)
        End Function
        Public ReadOnly Property ShapeType() As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return m_fields.Field(1).GeometryDef.GeometryType
            End Get
        End Property
        Public ReadOnly Property ShapeFieldName() As String Implements IFeatureClass.ShapeFieldName
            Get
                Return "Shape"
            End Get
        End Property
        Public ReadOnly Property FeatureType() As esriFeatureType Implements IFeatureClass.FeatureType
            Get
                Return esriFeatureType.esriFTSimple
            End Get
        End Property
        Public ReadOnly Property FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Get
                Return Rows.Where(Function(r) Matches(r, QueryFilter)).Count()
            End Get
        End Property
        ''' <summary>Buffered inserts not yet written are written first (a search reads the file's records).</summary>
        Public Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' Recycling is ignored. The cursor hands out the class's stored records themselves, so
            ' an edit to a returned feature changes what later searches and saves see at once; in
            ' ArcObjects, edits reach the data only through Store or UpdateFeature.
            WritePending(m_base, True)
            Return New ShapefileCursor(Me, Rows.Where(Function(r) Matches(r, filter)))
        End Function
        Public Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return New ShapefileCursor(Me, New ShapefileFeature() {}, useBuffering)
        End Function
        Public Function Update(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Update
            Return Search(filter, Recycling)
        End Function
        ''' <summary>Adds an attribute column (name cut to dBASE's 10 characters), empty in every record.</summary>
        Public Sub AddField(ByVal f As IField) Implements IFeatureClass.AddField
            If FindField(Left(f.Name, 10)) >= 0 Then Throw New COMException("Field already exists: " & f.Name)
            m_fields.List.Add(New Field With {.m_name = Left(f.Name, 10), .m_type = f.Type, .m_length = f.Length, .m_scale = f.Scale})
            For Each row In Rows
                ReDim Preserve row.Values(m_fields.FieldCount - 1)
            Next
            Save()
        End Sub
        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return New ShapefileFeature With {.Values = New Object(m_fields.FieldCount - 1) {}}
        End Function
        Public ReadOnly Property Name() As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(m_base)
            End Get
        End Property
        Public ReadOnly Property BrowseName() As String Implements IDataset.BrowseName
            Get
                Return IO.Path.GetFileName(m_base)
            End Get
        End Property
        Public ReadOnly Property Workspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return m_ws
            End Get
        End Property
        Public ReadOnly Property Extent() As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope
                For Each r In Rows.Where(Function(x) x.m_shape IsNot Nothing)
                    e.Union(r.m_shape.Envelope)
                Next
                e.SpatialReference = m_sr
                Return e
            End Get
        End Property
        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_sr
            End Get
        End Property
    End Class

    ''' <summary>Conversions between the stand-in's geometries and NetTopologySuite's.</summary>
    Friend Module NtsGeometry
        Private ReadOnly Factory As New Nts.GeometryFactory()

        Friend Function ShapeTypeOf(ByVal gd As IGeometryDef) As ShapeType
            Dim z = gd.HasZ, m = gd.HasM
            Select Case gd.GeometryType
                Case esriGeometryType.esriGeometryPolyline : Return If(z, ShapeType.PolyLineZM, If(m, ShapeType.PolyLineM, ShapeType.PolyLine))
                Case esriGeometryType.esriGeometryPolygon : Return If(z, ShapeType.PolygonZM, If(m, ShapeType.PolygonM, ShapeType.Polygon))
                Case esriGeometryType.esriGeometryMultipoint : Return If(z, ShapeType.MultiPointZM, If(m, ShapeType.MultiPointM, ShapeType.MultiPoint))
                Case Else : Return If(z, ShapeType.PointZM, If(m, ShapeType.PointM, ShapeType.Point))
            End Select
        End Function

        Private Function NewPoint(ByVal c As Nts.Coordinate, ByVal sr As ISpatialReference) As IPoint
            Dim p As New Point With {.SpatialReference = sr}
            p.PutCoords(c.X, c.Y)
            p.Z = c.Z
            Return p
        End Function

        Private Sub AddPart(ByVal g As PartsGeometry, ByVal coords As Nts.Coordinate(), ByVal sr As ISpatialReference)
            g.Parts.Add(coords.Select(Function(c) NewPoint(c, sr)).ToList())
        End Sub

        Friend Function FromNts(ByVal g As Nts.Geometry, ByVal sr As ISpatialReference) As IGeometry
            If g Is Nothing OrElse g.IsEmpty Then Return Nothing
            If TypeOf g Is Nts.Point Then Return NewPoint(g.Coordinate, sr)
            Dim result As PartsGeometry
            If TypeOf g Is Nts.LineString OrElse TypeOf g Is Nts.MultiLineString Then
                result = New Polyline
                For i = 0 To g.NumGeometries - 1
                    AddPart(result, g.GetGeometryN(i).Coordinates, sr)
                Next
            ElseIf TypeOf g Is Nts.Polygon OrElse TypeOf g Is Nts.MultiPolygon Then
                result = New Polygon
                For i = 0 To g.NumGeometries - 1
                    Dim pg = DirectCast(g.GetGeometryN(i), Nts.Polygon)
                    AddPart(result, pg.ExteriorRing.Coordinates, sr)
                    For Each h In pg.InteriorRings
                        AddPart(result, h.Coordinates, sr)
                    Next
                Next
            Else
                Return Nothing
            End If
            result.SpatialReference = sr
            Return result
        End Function

        Private Function Coords(ByVal pts As IEnumerable(Of IPoint), ByVal hasZ As Boolean) As Nts.Coordinate()
            Return pts.Select(Function(p) If(hasZ, New Nts.CoordinateZ(p.X, p.Y, If(Double.IsNaN(p.Z), 0, p.Z)), New Nts.Coordinate(p.X, p.Y))).ToArray()
        End Function

        Friend Function ToNts(ByVal g As IGeometry, Optional ByVal hasZ As Boolean = False) As Nts.Geometry
            If g Is Nothing OrElse g.IsEmpty Then Return Nothing
            If TypeOf g Is IPoint Then Return Factory.CreatePoint(Coords(New IPoint() {DirectCast(g, IPoint)}, hasZ)(0))
            If TypeOf g Is IEnvelope Then
                Dim e = DirectCast(g, IEnvelope)
                Return Factory.ToGeometry(New Nts.Envelope(e.XMin, e.XMax, e.YMin, e.YMax))
            End If
            Dim pg = DirectCast(g, PartsGeometry)
            If TypeOf g Is IPolygon OrElse TypeOf g Is IRing Then
                ' Clockwise rings are outer rings, as in shapefiles; the others are holes of the
                ' outer ring before them.
                Dim polys As New List(Of Nts.Polygon)
                Dim shell As Nts.LinearRing = Nothing, holes As New List(Of Nts.LinearRing)
                For Each part In pg.Parts
                    Dim ring = Factory.CreateLinearRing(Closed(Coords(part, hasZ)))
                    If shell Is Nothing OrElse Not NetTopologySuite.Algorithm.Orientation.IsCCW(ring.CoordinateSequence) Then
                        If shell IsNot Nothing Then polys.Add(Factory.CreatePolygon(shell, holes.ToArray()))
                        shell = ring : holes.Clear()
                    Else
                        holes.Add(ring)
                    End If
                Next
                If shell IsNot Nothing Then polys.Add(Factory.CreatePolygon(shell, holes.ToArray()))
                Return Factory.CreateMultiPolygon(polys.ToArray())
            End If
            Return Factory.CreateMultiLineString(pg.Parts.Select(Function(p) Factory.CreateLineString(Coords(p, hasZ))).ToArray())
        End Function

        Private Function Closed(ByVal c As Nts.Coordinate()) As Nts.Coordinate()
            If c.Length > 0 AndAlso Not c(0).Equals2D(c(c.Length - 1)) Then Return c.Concat({c(0).Copy()}).ToArray()
            Return c
        End Function

        ''' <summary>The spatial relation a filter asks for, between a record's shape and the filter's.</summary>
        Friend Function Relate(ByVal a As IGeometry, ByVal b As IGeometry, ByVal rel As esriSpatialRelEnum) As Boolean
            Dim ga = ToNts(a), gb = ToNts(b)
            Select Case rel
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return ga.Touches(gb)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return ga.Overlaps(gb)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return ga.Crosses(gb)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return ga.Within(gb)
                Case esriSpatialRelEnum.esriSpatialRelContains : Return ga.Contains(gb)
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects : Return ga.EnvelopeInternal.Intersects(gb.EnvelopeInternal)
                ' Every relation not listed above, such as esriSpatialRelRelation, is tested as a
                ' plain intersection in this stub; for esriSpatialRelRelation, ArcObjects
                ' evaluates the filter's relation description instead.
                Case Else : Return ga.Intersects(gb)
            End Select
        End Function
    End Module
End Namespace
