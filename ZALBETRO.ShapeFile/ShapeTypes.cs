namespace ZALBETRO.ShapeFile
{
    /// <summary>
    /// Shape type codes of the shapefile specification.
    /// </summary>
    public enum ShapeTypes
    {
        NullShape = 0,
        Point = 1,
        PolyLine = 3,
        Polygon = 5,
        MultiPoint = 8,
        PointZ = 11,
        PolyLineZ = 13,
        PolygonZ = 15,
        MultiPointZ = 18,
        PointM = 21,
        PolyLineM = 23,
        PolygonM = 25,
        MultiPointM = 28,
        MultiPatch = 31
    }

    /// <summary>
    /// Part type codes of a MultiPatch shape.
    /// </summary>
    public enum MultipatchPartTypes
    {
        TriangleStrip = 0,
        TriangleFan = 1,
        OuterRing = 2,
        InnerRing = 3,
        FirstRing = 4,
        Ring = 5
    }
}
