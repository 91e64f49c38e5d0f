' Stands in for the host's API (ArcObjects): spatial references read from the .prj text (WKT)
' beside the data: projected, geographic, or unknown where there is none.
Imports System.Globalization
Imports System.IO

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>One WKT node, KEYWORD["text", number, CHILD[...], ...].</summary>
    Friend Class WktNode
        Public Keyword As String
        Public ReadOnly Args As New List(Of Object)

        Public Function Child(ByVal key As String) As WktNode
            Return Args.OfType(Of WktNode)().FirstOrDefault(Function(n) String.Equals(n.Keyword, key, StringComparison.OrdinalIgnoreCase))
        End Function
        Public ReadOnly Property Text() As String
            Get
                Return If(Args.Count > 0 AndAlso TypeOf Args(0) Is String, CStr(Args(0)), "")
            End Get
        End Property
        Public Function Number(ByVal i As Integer) As Double
            Return Double.Parse(CStr(Args(i)), CultureInfo.InvariantCulture)
        End Function
        ''' <summary>The code of an AUTHORITY child, 0 when there is none.</summary>
        Public ReadOnly Property Code() As Integer
            Get
                Dim a = Child("AUTHORITY")
                Dim c As Integer
                If a IsNot Nothing AndAlso a.Args.Count > 1 AndAlso Integer.TryParse(CStr(a.Args(1)), c) Then Return c
                Return 0
            End Get
        End Property

        Public Shared Function Parse(ByVal wkt As String) As WktNode
            Dim pos As Integer = 0
            Return ReadNode(wkt, pos)
        End Function

        Private Shared Function ReadNode(ByVal s As String, ByRef pos As Integer) As WktNode
            Dim n As New WktNode
            Dim start = pos
            While pos < s.Length AndAlso (Char.IsLetterOrDigit(s(pos)) OrElse s(pos) = "_"c) : pos += 1 : End While
            n.Keyword = s.Substring(start, pos - start).Trim()
            If pos >= s.Length OrElse (s(pos) <> "["c AndAlso s(pos) <> "("c) Then Return n
            pos += 1
            Do
                While pos < s.Length AndAlso Char.IsWhiteSpace(s(pos)) : pos += 1 : End While
                If pos >= s.Length Then Exit Do
                Dim c = s(pos)
                If c = "]"c OrElse c = ")"c Then pos += 1 : Exit Do
                If c = ","c Then
                    pos += 1
                ElseIf c = """"c Then
                    Dim e = s.IndexOf(""""c, pos + 1)
                    n.Args.Add(s.Substring(pos + 1, e - pos - 1))
                    pos = e + 1
                ElseIf Char.IsLetter(c) Then
                    n.Args.Add(ReadNode(s, pos))
                Else
                    start = pos
                    While pos < s.Length AndAlso ",])".IndexOf(s(pos)) < 0 : pos += 1 : End While
                    n.Args.Add(s.Substring(start, pos - start).Trim())
                End If
            Loop
            Return n
        End Function
    End Class

    Public Class LinearUnit
        Implements ILinearUnit
        Friend m_name As String, m_code As Integer, m_meters As Double = 1.0
        Public ReadOnly Property Name() As String Implements IUnit.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property FactoryCode() As Integer Implements IUnit.FactoryCode
            Get
                Return m_code
            End Get
        End Property
        Public ReadOnly Property MetersPerUnit() As Double Implements ILinearUnit.MetersPerUnit
            Get
                Return m_meters
            End Get
        End Property
    End Class

    Public Class AngularUnit
        Implements IAngularUnit
        Friend m_name As String, m_code As Integer, m_radians As Double = Math.PI / 180
        Public ReadOnly Property Name() As String Implements IUnit.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property FactoryCode() As Integer Implements IUnit.FactoryCode
            Get
                Return m_code
            End Get
        End Property
        Public ReadOnly Property RadiansPerUnit() As Double Implements IAngularUnit.RadiansPerUnit
            Get
                Return m_radians
            End Get
        End Property
    End Class

    Public Class Datum
        Implements IDatum
        Friend m_name As String, m_code As Integer
        Public ReadOnly Property Name() As String Implements IDatum.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property FactoryCode() As Integer Implements IDatum.FactoryCode
            Get
                Return m_code
            End Get
        End Property
    End Class

    ''' <summary>Common part of the coordinate systems: name, factory code and the WKT they came from.</summary>
    Public MustInherit Class CoordinateSystem
        Implements ISpatialReference2
        Friend m_name As String = "Unknown", m_code As Integer, Wkt As String = ""
        Public ReadOnly Property Name() As String Implements ISpatialReference.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property FactoryCode() As Integer Implements ISpatialReference.FactoryCode
            Get
                Return m_code
            End Get
        End Property
    End Class

    Public Class UnknownCoordinateSystem
        Inherits CoordinateSystem
        Implements IUnknownCoordinateSystem
    End Class

    Public Class GeographicCoordinateSystem
        Inherits CoordinateSystem
        Implements IGeographicCoordinateSystem
        Friend m_datum As New Datum, m_unit As New AngularUnit
        Public ReadOnly Property Datum() As IDatum Implements IGeographicCoordinateSystem.Datum
            Get
                Return m_datum
            End Get
        End Property
        Public ReadOnly Property CoordinateUnit() As IAngularUnit Implements IGeographicCoordinateSystem.CoordinateUnit
            Get
                Return m_unit
            End Get
        End Property
    End Class

    Public Class ProjectedCoordinateSystem
        Inherits CoordinateSystem
        Implements IProjectedCoordinateSystem
        Friend m_gcs As New GeographicCoordinateSystem, m_unit As New LinearUnit
        Public ReadOnly Property GeographicCoordinateSystem() As IGeographicCoordinateSystem Implements IProjectedCoordinateSystem.GeographicCoordinateSystem
            Get
                Return m_gcs
            End Get
        End Property
        Public ReadOnly Property CoordinateUnit() As ILinearUnit Implements IProjectedCoordinateSystem.CoordinateUnit
            Get
                Return m_unit
            End Get
        End Property
    End Class

    ''' <summary>The spatial reference dialog: the stand-in has none and keeps the reference it is given.</summary>
    Public Class SpatialReferenceDialog
        Implements ISpatialReferenceDialog2
        ''' <summary>
        ''' All flags and the window handle are ignored and the argument object itself comes back,
        ''' so a caller that edits the result also changes the reference it passed in. In
        ''' ArcObjects, by contrast, the flags decide which parts of the reference the user may
        ''' edit.
        ''' </summary>
        Public Function DoModalEdit(ByVal spatialReference As ISpatialReference, ByVal isXYOnly As Boolean, ByVal isZOnly As Boolean, _
                                   ByVal isMOnly As Boolean, ByVal isXYDomainOnly As Boolean, ByVal isZDomainOnly As Boolean, _
                                   ByVal isMDomainOnly As Boolean, ByVal isDomainEditable As Boolean, ByVal hParentWnd As Integer) As ISpatialReference Implements ISpatialReferenceDialog2.DoModalEdit
            Return spatialReference
        End Function
    End Class

    Public Module SpatialReferences
        ''' <summary>EPSG codes of common datums, for .prj files that carry no AUTHORITY.</summary>
        Private ReadOnly DatumCodes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"WGS_1984", 6326}, {"North_American_1983", 6269}, {"North_American_1927", 6267},
            {"ETRS_1989", 6258}, {"European_1950", 6230}, {"OSGB_1936", 6277}}

        Public Function FromWkt(ByVal wkt As String) As ISpatialReference
            If String.IsNullOrWhiteSpace(wkt) Then Return New UnknownCoordinateSystem
            Dim n = WktNode.Parse(wkt.Trim())
            Select Case n.Keyword.ToUpperInvariant()
                Case "PROJCS"
                    Dim p As New ProjectedCoordinateSystem With {.m_name = n.Text, .m_code = n.Code, .Wkt = wkt}
                    If n.Child("GEOGCS") IsNot Nothing Then p.m_gcs = Geographic(n.Child("GEOGCS"), "")
                    Dim u = n.Child("UNIT")
                    If u IsNot Nothing Then p.m_unit = New LinearUnit With {.m_name = u.Text, .m_code = u.Code, .m_meters = u.Number(1)}
                    Return p
                Case "GEOGCS"
                    Return Geographic(n, wkt)
                Case Else
                    Return New UnknownCoordinateSystem With {.Wkt = wkt}
            End Select
        End Function

        Private Function Geographic(ByVal n As WktNode, ByVal wkt As String) As GeographicCoordinateSystem
            Dim g As New GeographicCoordinateSystem With {.m_name = n.Text, .m_code = n.Code, .Wkt = wkt}
            Dim d = n.Child("DATUM")
            If d IsNot Nothing Then
                Dim code = d.Code
                Dim key = If(d.Text.StartsWith("D_"), d.Text.Substring(2), d.Text)
                If code = 0 Then DatumCodes.TryGetValue(key, code)
                g.m_datum = New Datum With {.m_name = d.Text, .m_code = code}
            End If
            Dim u = n.Child("UNIT")
            If u IsNot Nothing Then g.m_unit = New AngularUnit With {.m_name = u.Text, .m_code = u.Code, .m_radians = u.Number(1)}
            Return g
        End Function

        ''' <summary>The reference in the .prj beside a data file or inside a data folder.</summary>
        Public Function FromPrj(ByVal prjPath As String) As ISpatialReference
            Return FromWkt(If(File.Exists(prjPath), File.ReadAllText(prjPath), ""))
        End Function

        ''' <summary>The WKT to store for a reference, "" for none or an unknown one.</summary>
        Public Function WktOf(ByVal sr As ISpatialReference) As String
            Dim cs = TryCast(sr, CoordinateSystem)
            Return If(cs Is Nothing OrElse TypeOf sr Is IUnknownCoordinateSystem, "", cs.Wkt)
        End Function

        Friend Function SameSystem(ByVal a As ISpatialReference, ByVal b As ISpatialReference) As Boolean
            If a Is Nothing OrElse b Is Nothing OrElse TypeOf a Is IUnknownCoordinateSystem OrElse TypeOf b Is IUnknownCoordinateSystem Then Return True
            Return a.Name = b.Name AndAlso a.FactoryCode = b.FactoryCode
        End Function
    End Module
End Namespace
