Imports System.IO
Imports TaldeLia
Imports Xunit

Public Class TinTests
    ''' <summary>Writes clsTin's point file: the min and max extents, then x, y, z records.</summary>
    Friend Shared Function WritePointFile(pts As Double(,)) As String
        Dim path As String = IO.Path.GetTempFileName()
        Dim n As Integer = pts.GetLength(0)
        Dim xmin = Double.MaxValue, ymin = Double.MaxValue, xmax = Double.MinValue, ymax = Double.MinValue
        For i = 0 To n - 1
            xmin = Math.Min(xmin, pts(i, 0)) : xmax = Math.Max(xmax, pts(i, 0))
            ymin = Math.Min(ymin, pts(i, 1)) : ymax = Math.Max(ymax, pts(i, 1))
        Next
        Using w As New BinaryWriter(File.Create(path))
            w.Write(xmin) : w.Write(ymin) : w.Write(0.0F)
            w.Write(xmax) : w.Write(ymax) : w.Write(0.0F)
            For i = 0 To n - 1
                w.Write(pts(i, 0)) : w.Write(pts(i, 1)) : w.Write(CSng(pts(i, 2)))
            Next
        End Using
        Return path
    End Function

    Private Shared Function DataTriangles(t As clsTin) As List(Of Integer())
        Dim res As New List(Of Integer())
        For Each tri In t.tList
            If tri.inDA Then
                Dim v = {tri.he.v2, tri.he.nextHE.v2, tri.he.nextHE.nextHE.v2}
                Array.Sort(v)
                res.Add(v)
            End If
        Next
        Return res
    End Function

    Private Shared Function HullVertices(t As clsTin) As HashSet(Of Integer)
        Return New HashSet(Of Integer)(t.hList.Where(Function(h) h > 4))
    End Function

    <Fact>
    Public Sub CreateTinIsDelaunay()
        ' A square with one point off centre: Delaunay splits the square into four triangles
        ' around the inner point, and the hull is the four corners.
        Dim t As New clsTin()
        Assert.True(t.createTin(WritePointFile({{0, 0, 1}, {10, 0, 2}, {10, 10, 3}, {0, 10, 4}, {4, 6, 5}})))
        Dim tris = DataTriangles(t)
        Assert.Equal(4, tris.Count)
        Assert.All(tris, Sub(v) Assert.Contains(9, v))
        Assert.Equal(New HashSet(Of Integer)({5, 6, 7, 8}), HullVertices(t))
        Assert.Equal(5, t.dnodes)
        ' A thin quadrilateral: the Delaunay diagonal is the short one (3-4), not the long one.
        Dim q As New clsTin()
        Assert.True(q.createTin(WritePointFile({{0, 0, 0}, {10, 0, 0}, {5, 1, 0}, {5, -1, 0}})))
        Dim qt = DataTriangles(q)
        Assert.Equal(2, qt.Count)
        Assert.All(qt, Sub(v)
                           Assert.Contains(7, v)
                           Assert.Contains(8, v)
                       End Sub)
    End Sub

    <Fact>
    Public Sub CollinearPointOnAnEdgeSplitsIt()
        ' The third point lies on the edge between the first two hull points of a triangle.
        Dim t As New clsTin()
        Assert.True(t.createTin(WritePointFile({{0, 0, 0}, {10, 0, 0}, {5, 10, 0}, {5, 0, 7}})))
        Dim tris = DataTriangles(t)
        Assert.Equal(2, tris.Count)
        Assert.All(tris, Sub(v) Assert.Contains(8, v))
        Assert.Equal(4, HullVertices(t).Count)
    End Sub

    <Fact>
    Public Sub TinFolderRoundTrip()
        Dim t As New clsTin()
        Assert.True(t.createTin(WritePointFile({{0, 0, 1}, {10, 0, 2}, {10, 10, 3}, {0, 10, 4}, {4, 6, 5}, {7, 2, 6}})))
        Dim dir As String = Path.Combine(Path.GetTempPath(), "tin" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Assert.True(t.writeTin(dir))
        Dim r As New clsTin(dir)
        Assert.Equal(t.vList.Count, r.vList.Count)
        For i = 0 To t.vList.Count - 1
            Assert.Equal(t.vList(i).x, r.vList(i).x)
            Assert.Equal(t.vList(i).y, r.vList(i).y)
            Assert.Equal(t.vList(i).z, r.vList(i).z)
        Next
        Assert.Equal(t.tList.Count, r.tList.Count)
        For i = 0 To t.tList.Count - 1
            Assert.Equal(t.tList(i).he.v2, r.tList(i).he.v2)
            Assert.Equal(t.tList(i).he.nextHE.v2, r.tList(i).he.nextHE.v2)
            Assert.Equal(t.tList(i).inDA, r.tList(i).inDA)
            Assert.Equal(t.tList(i).he.twinHE Is Nothing, r.tList(i).he.twinHE Is Nothing)
        Next
        Assert.Equal(t.dtriangles, r.dtriangles)
    End Sub

    <Fact>
    Public Sub AddPointsRebuildsTheHull()
        ' A point added inside the square leaves the hull as the bounding entries and the four
        ' corners, whether the TIN was just built or read back from its folder.
        Dim t As New clsTin()
        Assert.True(t.createTin(WritePointFile({{0, 0, 1}, {10, 0, 2}, {10, 10, 3}, {0, 10, 4}, {4, 6, 5}})))
        Assert.True(t.addPoints(WritePointFile({{6, 3, 7}})))
        Assert.Equal(9, t.hList.Count)
        Assert.Equal(9, t.chull)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "tin" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Assert.True(t.writeTin(dir))
        Dim r As New clsTin(dir)
        Assert.True(r.addPoints(WritePointFile({{3, 3, 8}})))
        Assert.Equal(New Integer() {3, 4, 1, 2, -1}, r.hList.Take(5).ToArray())
        Assert.Equal(9, r.hList.Count)
        Assert.Equal(New HashSet(Of Integer)({5, 6, 7, 8}), HullVertices(r))
    End Sub
End Class
