using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

namespace ZALBETRO.ShapeFile
{
    /// <summary>
    /// The RecordHeader specifies the order number and size of the record.
    /// </summary>
    public struct RecordHeader
    {
        private int _recordNumber;
        private int _recordLength;

        public int RecordNumber { get { return _recordNumber; } set { _recordNumber = value; } }
        public int RecordLength { get { return _recordLength; } set { _recordLength = value; } }
    }

    /// <summary>
    /// A Point has an X and a Y value to store its position.
    /// </summary>
    public struct Point
    {
        private double _x;
        private double _y;

        public double X { get { return _x; } set { _x = value; } }
        public double Y { get { return _y; } set { _y = value; } }

        public Point(double x, double y)
            : this()
        {
            X = x;
            Y = y;
        }
    }

    /// <summary>
    /// A Box represents a rectangle. It is used for our bounding box constructs.
    /// </summary>
    public struct Box
    {
        private Point _min;
        private Point _max;

        public Point Min { get { return _min; } set { _min = value; } }
        public Point Max { get { return _max; } set { _max = value; } }

        public Box(double minX, double minY, double maxX, double maxY)
            : this()
        {
            Min = new Point(minX, minY);
            Max = new Point(maxX, maxY);
        }

        public Box(Point min, Point max)
            : this()
        {
            Min = min;
            Max = max;
        }
    }

    /// <summary>
    /// A PartsCollection is used for PointZ groupings (i.e. polylines and polygons). Since
    /// they are really just a list of Ints, we make the copy in memory kind of an array.
    /// </summary>
    public class PartsCollection
    {
        private int[] parts;

        public int this[int index]
        {
            get { return parts[index]; }
            set { parts[index] = value; }
        }
        public int Count { get { return parts.Length; } }

        public PartsCollection(int numParts)
        {
            parts = new int[numParts];
        }
    }

    /// <summary>
    /// A MultipatchPartsTypeCollection stores a list of part types. Using this class
    /// acts as a wrapper so that invalid part types can't be entered.
    /// </summary>
    public class MultipatchPartsTypeCollection
    {
        private MultipatchPartTypes[] parts;

        public MultipatchPartTypes this[int index]
        {
            get { return parts[index]; }
            set { parts[index] = value; }
        }
        public int Count { get { return parts.Length; } }

        public MultipatchPartsTypeCollection(int numParts)
        {
            parts = new MultipatchPartTypes[numParts];
        }
    }

    /// <summary>
    /// A MultiPoint is a basic shape consisting of a list of dots on the 
    /// plane. Unlike polylines, the dots aren't connected.
    /// </summary>
    public struct MultiPoint
    {
        private Point[] points;

        public Box BoundingBox { get; set; }
        public int NumPoints { get { return points.Length; } }

        public Point this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        public MultiPoint(int numPoints)
            : this()
        {
            points = new Point[numPoints];
        }
    }

    /// <summary>
    /// A Polyline stores a list of connected points, along with information about how
    /// they are grouped (in this respect, these objects are similar to Polygons).
    /// Creating a Polyline with 4 points and 2 parts, for example, will create two sets of
    /// connected points with 2 points each (two sets because there are two parts).
    /// </summary>
    public struct Polyline
    {
        private Point[] points;
        private PartsCollection parts;

        public Box BoundingBox { get; set; }
        public int NumPoints { get { return points.Length; } }
        public int NumParts { get { return parts.Count; } }
        public PartsCollection Parts { get { return parts; } }

        public Point this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        /// <summary>
        /// The constructor only sizes the arrays. The caller fills the part starts, the points and
        /// BoundingBox, and the writer takes the box as given without computing it.
        /// </summary>
        public Polyline(int numParts, int numPoints)
            : this()
        {
            points = new Point[numPoints];
            parts = new PartsCollection(numParts);
        }

        /// <summary>
        /// Returns a copy of one part's points, starting at its start index. Every part except the
        /// last ends just before the next part's start; the last runs to the end of the points. For
        /// parts {0, 2} over 4 points, part 1 is points 2 and 3.
        /// </summary>
        public Point[] GetPart(int index)
        {
            int partStart = Parts[index];
            int partEnd = points.Length - 1;
            if (index < Parts.Count - 1)
                partEnd = Parts[index + 1] - 1;

            // A part start that is not increasing would make this length zero or negative, and the
            // array allocation would throw.
            Point[] values = new Point[partEnd - partStart + 1];
            for (int i = 0; i < values.Length; i++)
                values[i] = this[partStart + i];
            return values;
        }
    }

    /// <summary>
    /// Similar to a Polyline in many respects. The main difference is that Polygons are
    /// closed up.
    /// </summary>
    public struct Polygon
    {
        private Point[] points;
        private PartsCollection parts;

        public Box BoundingBox { get; set; }
        public int NumPoints { get { return points.Length; } }
        public int NumParts { get { return parts.Count; } }
        public PartsCollection Parts { get { return parts; } }

        public Point this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        public Polygon(int numParts, int numPoints)
            : this()
        {
            points = new Point[numPoints];
            parts = new PartsCollection(numParts);
        }
    }

    /// <summary>
    /// A PointZ has the same function as the Point structure, but also provides
    /// elevation and measure information.
    /// </summary>
    public class PointZ
    {
        private double _x;
        private double _y;
        private double _z;
        private double _m;

        public double X { get { return _x; } set { _x = value; } }
        public double Y { get { return _y; } set { _y = value; } }
        public double Z { get { return _z; } set { _z = value; } }
        public double M { get { return _m; } set { _m = value; } }

        public PointZ(double x, double y, double z, double m)
        {
            X = x;
            Y = y;
            Z = z;
            M = m;
        }
    }

    /// <summary>
    /// Similar in structure to a MultiPoint, but 3d.
    /// </summary>
    public struct MultiPointZ
    {
        private PointZ[] points;

        public Box BoundingBox { get; set; }
        public double MinZ { get; set; }
        public double MaxZ { get; set; }
        public double MinM { get; set; }
        public double MaxM { get; set; }
        public int NumPoints { get { return points.Length; } }

        public PointZ this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        public MultiPointZ(int numPoints)
            : this()
        {
            points = new PointZ[numPoints];
        }
    }

    /// <summary>
    /// Similar in structure to the Polyline, but 3d.
    /// </summary>
    public struct PolylineZ
    {
        private PointZ[] points;
        private PartsCollection parts;

        public Box BoundingBox { get; set; }
        public double MinZ { get; set; }
        public double MaxZ { get; set; }
        public double MinM { get; set; }
        public double MaxM { get; set; }
        public int NumPoints { get { return points.Length; } }
        public int NumParts { get { return parts.Count; } }
        public PartsCollection Parts { get { return parts; } }

        public PointZ this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        public PolylineZ(int numParts, int numPoints)
            : this()
        {
            points = new PointZ[numPoints];
            parts = new PartsCollection(numParts);
        }
    }

    /// <summary>
    /// Similar to a PolylineZ in many respects. The main difference is that PolygonZs are
    /// closed up.
    /// </summary>
    public struct PolygonZ
    {
        private PointZ[] points;
        private PartsCollection parts;

        public Box BoundingBox { get; set; }
        public double MinZ { get; set; }
        public double MaxZ { get; set; }
        public double MinM { get; set; }
        public double MaxM { get; set; }
        public int NumPoints { get { return points.Length; } }
        public int NumParts { get { return parts.Count; } }
        public PartsCollection Parts { get { return parts; } }

        public PointZ this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        public PolygonZ(int numParts, int numPoints)
            : this()
        {
            points = new PointZ[numPoints];
            parts = new PartsCollection(numParts);
        }
    }

    /// <summary>
    /// A Multipatch is like a PolyZ, but it a list of triangles in 3d space.
    /// </summary>
    public struct Multipatch
    {
        /// <summary>
        /// PointZ is a class, so these array slots start as null until the caller sets them.
        /// </summary>
        private PointZ[] points;
        private PartsCollection parts;
        private MultipatchPartsTypeCollection partTypes;

        public Box BoundingBox { get; set; }
        public int NumPoints { get { return points.Length; } }
        public int NumParts { get { return parts.Count; } }
        public PartsCollection Parts { get { return parts; } }
        public MultipatchPartsTypeCollection PartTypes { get { return partTypes; } }

        public PointZ this[int index]
        {
            get { return points[index]; }
            set { points[index] = value; }
        }

        public double ZRange1 { get; set; }
        public double ZRange2 { get; set; }
        public double MRange1 { get; set; }
        public double MRange2 { get; set; }

        public Multipatch(int numParts, int numPoints)
            : this()
        {
            points = new PointZ[numPoints];
            parts = new PartsCollection(numParts);
            partTypes = new MultipatchPartsTypeCollection(numParts);
        }
    }

    /// <summary>
    /// The main file header has information about the shape type, bounding box, and other
    /// information about the .shp file.
    /// </summary>
    public class MainFileHeader
    {
        public int FileCode;
        public int FileLength;
        public int Version;
        private int internalShapeType;
        public Box BoundingBox;
        public double MinZ;
        public double MaxZ;
        public double MinM;
        public double MaxM;
        private ShapeTypes shapeType;

        /// <summary>
        /// The raw int and the enum are kept in step. Any int is accepted, even one with no named
        /// ShapeTypes value.
        /// </summary>
        public int InternalShapeType
        {
            get { return internalShapeType; }
            set
            {
                internalShapeType = value;
                shapeType = (ShapeTypes)value;
            }
        }

        public ShapeTypes ShapeType { get { return shapeType; } }
    }

    public class ShapeFileWriter : IDisposable
    {

        private Stream outputStream;
        private BinaryWriter binWriter;
        private int internalShapeType;
        private ShapeTypes shapeType;
        private double minX;
        private double minY;
        private double maxX;
        private double maxY;
        private double minZ = 0.0;
        private double maxZ = 0.0;
        private double minM = 0.0;
        private double maxM = 0.0;
        private string shapeFileName;
        private int currentRecord = 0;
        private int totalSize = 0;

        private List<int> indexOffset = new List<int>();
        private List<int> indexLength = new List<int>();

        public ShapeFileWriter(ShapeTypes shapeType, string fileName)
        {
            internalShapeType = (int)shapeType;
            this.shapeType = shapeType;
            outputStream = new FileStream(fileName, FileMode.Create);
            binWriter = new BinaryWriter(outputStream);
            shapeFileName = fileName;
            // The header space has to be reserved before any record is written.
            WriteEmptyHeader();
        }

        //write the remaining header and close
        public void Close()
        {
            if (outputStream != null)
            {
                // This seeks back to the start, so it must run before the stream closes.
                WriteHeader();
                outputStream.Close();

                //generate the index file
                CreateIndexFile();
                outputStream = null;
            }
        }

        void IDisposable.Dispose()
        {
            Close();
        }

        private void WriteInt32BigEn(int value)
        {
            WriteInt32BigEn(this.binWriter, value);
        }

        /// <summary>
        /// This reverses the 4 bytes that BitConverter returns in host order. The record headers
        /// and header length fields are written this way, while the other ints and doubles go out
        /// through BinaryWriter's little-endian Write.
        /// </summary>
        private void WriteInt32BigEn(BinaryWriter writer, int value)
        {
            byte[] temp = BitConverter.GetBytes(value); 
            byte[] buffer = new byte[4]; 
            buffer[3] = temp[0]; 
            buffer[2] = temp[1]; 
            buffer[1] = temp[2]; 
            buffer[0] = temp[3];

            foreach (byte b in buffer)
                writer.Write(b);
        }

        /// <summary>
        /// This reserves the 100-byte header so that records start at byte 100. WriteHeader
        /// overwrites it later, once the extent and size are known.
        /// </summary>
        private void WriteEmptyHeader()
        {
            binWriter.Seek(0, SeekOrigin.Begin);
            for (int i = 0; i < 100; i++)
                binWriter.Write((byte)0);
        }

        public void WriteHeader()
        {
            // The header fields total 100 bytes: 4 for the code, 20 unused, 4 for the length, 4
            // for the version, 4 for the type and 64 for eight doubles. This exactly fills the
            // space reserved by WriteEmptyHeader.
            binWriter.Seek(0, SeekOrigin.Begin);
            WriteInt32BigEn(9994); //write file code
            // Five unused ints are written as 20 zero bytes.
            for (int i = 0; i < 20; i++) //5 unused ints
                binWriter.Write((byte)0);
            WriteInt32BigEn(50 + totalSize); //file length in words, header included
            binWriter.Write(1000); //version
            binWriter.Write(internalShapeType); //shape type
            binWriter.Write(minX); //minX
            binWriter.Write(minY); //minY
            binWriter.Write(maxX); //maxX
            binWriter.Write(maxY); //maxY
            binWriter.Write(minZ); //minZ
            binWriter.Write(maxZ); //maxZ
            binWriter.Write(minM); //minM
            binWriter.Write(maxM); //maxM
        }

        public void CreateIndexFile()
        {
            string fileName = Path.ChangeExtension(shapeFileName, ".shx");

            using (FileStream fs = new FileStream(fileName, FileMode.Create))
            using (BinaryWriter writer = new BinaryWriter(fs))
            {
                int fileLength = 50 + indexOffset.Count * 4;

                WriteInt32BigEn(writer, 9994); //write file code
                for (int i = 0; i < 20; i++) //5 unused ints
                    writer.Write((byte)0);
                WriteInt32BigEn(writer, fileLength); //file length
                writer.Write(1000); //version
                writer.Write(internalShapeType); //shape type
                writer.Write(minX); //minX
                writer.Write(minY); //minY
                writer.Write(maxX); //maxX
                writer.Write(maxY); //maxY
                writer.Write(minZ); //minZ
                writer.Write(maxZ); //maxZ
                writer.Write(minM); //minM
                writer.Write(maxM); //maxM

                // Each index entry is the record's offset and length in 16-bit words, both
                // big-endian. The two lists grow together, so the same index always refers to the
                // same record.
                for (int i = 0; i < indexOffset.Count; i++)
                {
                    WriteInt32BigEn(writer, indexOffset[i]);
                    WriteInt32BigEn(writer, indexLength[i]);
                }
            }
        }

        /// <summary>
        /// This writes X then Y as little-endian doubles with no record header. The record writers
        /// build on it.
        /// </summary>
        public void WriteSinglePoint(Point point)
        {
            binWriter.Write(point.X);
            binWriter.Write(point.Y);
        }

        public void WritePolyline(Polyline polyline)
        {
            //header
            currentRecord++;
            // 44 bytes is 4 for the type, 32 for the box and 4 each for the part and point counts.
            // Each part index adds 4 bytes and each point adds 16, so 2 parts and 4 points give 44
            // + 8 + 64 = 116.
            int recordLength = 44; //shape type, bounding box and counts
            recordLength += 4 * polyline.NumParts;
            recordLength += 16 * polyline.NumPoints;
            //write the header info in big-endian
            WriteInt32BigEn(currentRecord);
            WriteInt32BigEn(recordLength / 2); //content length in 16-bit words

            // The type is written per record regardless of the writer's shapeType, so the header
            // type should match the records written.
            binWriter.Write((int)ShapeTypes.PolyLine);
            //bounding box
            WriteSinglePoint(polyline.BoundingBox.Min);
            WriteSinglePoint(polyline.BoundingBox.Max);
            
            // parts
            binWriter.Write(polyline.NumParts);
            //num points
            binWriter.Write(polyline.NumPoints);

            for (int i = 0; i < polyline.NumParts; i++)
                binWriter.Write(polyline.Parts[i]);
            for (int i = 0; i < polyline.NumPoints; i++)
                WriteSinglePoint(polyline[i]);

            //update final header values
            totalSize += (8 + recordLength) / 2;

            // The first record sets the extent outright. Merging it into the zero-initialised
            // fields would wrongly pull the 0,0 origin into the box.
            if (currentRecord == 1)
            {
                minX = polyline.BoundingBox.Min.X;
                minY = polyline.BoundingBox.Min.Y;
                maxX = polyline.BoundingBox.Max.X;
                maxY = polyline.BoundingBox.Max.Y;
                // The first record starts right after the 100-byte header, which is 50 words.
                indexOffset.Add(50); //first offset is always 50
            }
            else
            {
                minX = Math.Min(minX, polyline.BoundingBox.Min.X);
                minY = Math.Min(minY, polyline.BoundingBox.Min.Y);
                maxX = Math.Max(maxX, polyline.BoundingBox.Max.X);
                maxY = Math.Max(maxY, polyline.BoundingBox.Max.Y);
                // Records sit back to back, so each offset is the previous offset plus the
                // previous content length and the 4-word record header. With polyline contents of
                // 58 words each, the offsets run 50, 112, 174.
                indexOffset.Add(indexOffset.Last() + indexLength.Last() + 4);
            }
            // The index length is the content length in words, without the record header. For a
            // polyline with 2 parts and 4 points that is 116 / 2 = 58.
            indexLength.Add(recordLength / 2);
        }

        public void WritePoint(Point point)
        {
            //header
            currentRecord++;
            // 20 bytes is the 4-byte type plus two 8-byte doubles.
            int recordLength = 20;
            //write the header info in big-endian
            WriteInt32BigEn(currentRecord);
            WriteInt32BigEn(recordLength / 2); //content length in 16-bit words

            binWriter.Write((int)ShapeTypes.Point);
            WriteSinglePoint(point);

            //update final header values
            totalSize += (8 + recordLength) / 2;

            // As for polylines, the first point seeds the extent and the first index offset.
            if (currentRecord == 1)
            {
                minX = point.X;
                minY = point.Y;
                maxX = point.X;
                maxY = point.Y;
                indexOffset.Add(50); //first offset is always 50
            }
            else
            {
                minX = Math.Min(minX, point.X);
                minY = Math.Min(minY, point.Y);
                maxX = Math.Max(maxX, point.X);
                maxY = Math.Max(maxY, point.Y);
                indexOffset.Add(indexOffset.Last() + indexLength.Last() + 4);
            }
            // As for polylines, this is 20 / 2 = 10 words per point record.
            indexLength.Add(recordLength / 2);
        }
    }

    // exception that is thrown whenever something goes wrong
    public class ShapeFileException : Exception
    {
        public ShapeFileException(string msg)
            : base(msg)
        {
        }
    }
}
