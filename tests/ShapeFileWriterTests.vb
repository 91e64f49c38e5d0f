Imports System.IO
Imports NetTopologySuite.IO.Esri
Imports Xunit
Imports ZALBETRO.ShapeFile

Public Class ShapeFileWriterTests
    Private Shared Function TempShp() As String
        Return Path.Combine(Path.GetTempPath(), "zs" & Guid.NewGuid().ToString("N") & ".shp")
    End Function

    ''' <summary>
    ''' Writes a dBASE III table (version byte 3, record count n) whose header is 65 bytes: the
    ''' 32-byte header, one 32-byte descriptor for a character field ID of width 1, and the 13
    ''' terminator; each record is 2 bytes (deletion flag plus the field), written as blanks,
    ''' followed by the end-of-file byte 26.
    ''' </summary>
    Private Shared Sub WriteEmptyDbf(shp As String, n As Integer)
        ' The writer leaves out the .dbf; a conforming reader wants one, so the test adds it.
        Using w As New BinaryWriter(File.Create(Path.ChangeExtension(shp, ".dbf")))
            w.Write(CByte(3)) : w.Write(New Byte() {126, 1, 1}) : w.Write(n)
            w.Write(CShort(65)) : w.Write(CShort(2)) : w.Write(New Byte(19) {})
            w.Write(Text.Encoding.ASCII.GetBytes("ID".PadRight(11, Chr(0)))) : w.Write(CByte(AscW("C")))
            w.Write(0) : w.Write(CByte(1)) : w.Write(CByte(0)) : w.Write(New Byte(13) {})
            w.Write(CByte(13))
            For i = 1 To n : w.Write(New Byte() {32, 32}) : Next
            w.Write(CByte(26))
        End Using
    End Sub

    ''' <summary>
    ''' Reads a big-endian 32-bit integer, the byte order the shapefile header uses for its file
    ''' length.
    ''' </summary>
    Private Shared Function BigEndianAt(b As Byte(), i As Integer) As Integer
        Return (CInt(b(i)) << 24) Or (CInt(b(i + 1)) << 16) Or (CInt(b(i + 2)) << 8) Or b(i + 3)
    End Function

    <Fact>
    Public Sub PointsReadBackBySpecReader()
        Dim shp = TempShp()
        Dim sw As New ShapeFileWriter(ShapeTypes.Point, shp)
        sw.WritePoint(New ZALBETRO.ShapeFile.Point(1.5, 2.5))
        sw.WritePoint(New ZALBETRO.ShapeFile.Point(-3, 4))
        sw.Close()
        ' Disposing after Close, as a Using block around it does, leaves the closed file as it is.
        DirectCast(sw, IDisposable).Dispose()
        WriteEmptyDbf(shp, 2)
        Dim feats = Shapefile.ReadAllFeatures(shp)
        Assert.Equal(2, feats.Length)
        Assert.Equal(1.5, feats(0).Geometry.Coordinate.X)
        Assert.Equal(2.5, feats(0).Geometry.Coordinate.Y)
        Assert.Equal(-3.0, feats(1).Geometry.Coordinate.X)
        ' The index holds each record's offset and content length in 16-bit words.
        Dim shx = File.ReadAllBytes(Path.ChangeExtension(shp, ".shx"))
        ' Each point record holds 20 bytes of content (4 for the type and 16 for X and Y), which
        ' is 10 words; the first record starts after the 100-byte header (50 words), and the
        ' second at 50 + 4 + 10 = 64, counting its 8-byte record header.
        Assert.Equal(New Byte() {0, 0, 0, 50, 0, 0, 0, 10, 0, 0, 0, 64, 0, 0, 0, 10}, shx.Skip(100).ToArray())
        ' The header stores the file length in words at byte 24: 100 + 2 × 28 = 156 bytes, which
        ' is 78 words.
        Assert.Equal(File.ReadAllBytes(shp).Length, 2 * BigEndianAt(File.ReadAllBytes(shp), 24))
    End Sub

    <Fact>
    Public Sub PolylinesReadBackBySpecReader()
        Dim shp = TempShp()
        Using sw As New ShapeFileWriter(ShapeTypes.PolyLine, shp)
            For k = 0 To 1
                Dim pl As New Polyline(1, 3)
                pl(0) = New ZALBETRO.ShapeFile.Point(k, 0)
                pl(1) = New ZALBETRO.ShapeFile.Point(k + 1, 2)
                pl(2) = New ZALBETRO.ShapeFile.Point(k + 3, 1)
                pl.Parts(0) = 0
                ' The box has to match the points: X runs from k to k + 3 and Y from 0 to 2.
                pl.BoundingBox = New Box(k, 0, k + 3, 2)
                sw.WritePolyline(pl)
            Next
        End Using
        WriteEmptyDbf(shp, 2)
        Dim feats = Shapefile.ReadAllFeatures(shp)
        Assert.Equal(2, feats.Length)
        ' The second feature (k = 1) has the points (1,0), (2,2) and (4,1).
        Dim c = feats(1).Geometry.Coordinates
        Assert.Equal(3, c.Length)
        Assert.Equal(2.0, c(1).X)
        Assert.Equal(2.0, c(1).Y)
        Assert.Equal(4.0, c(2).X)
    End Sub
End Class
