Imports System.Drawing.Drawing2D
Imports App.Support

Namespace FenlaNia.ETprofile
    ''' <summary>
    ''' One sample of a profile. Height -1000000000 marks a station without data. Type is a bit
    ''' mask: 1 = vertex of the drawn line, 2 and 4 pick label texts on the layout, 8 = point of a
    ''' point profile, 0 = a point the user set.
    ''' </summary>
    Public Structure profPoint
        Public Station As Double
        Public Height As Double
        Public Type As Integer
    End Structure

    ''' <summary>
    ''' A sampled profile: its points ordered by station. The extents are read off the points each
    ''' time; heights without data are skipped, and with none the height extents stay at
    ''' 1000000000 / -1000000000.
    ''' </summary>
    Public Class Profile
        Public Property Name As String
        Public Property Type As String
        Public Property pointList As New List(Of profPoint)

        Public ReadOnly Property MinStationing() As Double
            Get
                If pointList.Count = 0 Then Return 0
                Dim v As Double = Double.MaxValue
                For Each p As profPoint In pointList
                    If p.Station < v Then v = p.Station
                Next
                Return v
            End Get
        End Property

        Public ReadOnly Property MaxStationing() As Double
            Get
                If pointList.Count = 0 Then Return 0
                Dim v As Double = Double.MinValue
                For Each p As profPoint In pointList
                    If p.Station > v Then v = p.Station
                Next
                Return v
            End Get
        End Property

        Public ReadOnly Property MinHeight() As Double
            Get
                Dim v As Double = 1000000000
                For Each p As profPoint In pointList
                    If p.Height <> NO_DATA AndAlso p.Height < v Then v = p.Height
                Next
                Return v
            End Get
        End Property

        Public ReadOnly Property MaxHeight() As Double
            Get
                Dim v As Double = -1000000000
                For Each p As profPoint In pointList
                    If p.Height <> NO_DATA AndAlso p.Height > v Then v = p.Height
                Next
                Return v
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A feature projected on the profile: top (pHeight) and bottom (bHeight) heights at a
    ''' station, -1000000000 where there is none, and the category that picks a graphDefinition.
    ''' Single, as the chart's GDI+ paths take it.
    ''' </summary>
    Public Structure sPoint
        Public Station As Single
        Public pHeight As Single
        Public bHeight As Single
        Public pCategory As String
        Public Description As String
    End Structure

    ''' <summary>
    ''' The style of one category of projected features.
    ''' </summary>
    Public Class graphDefinition
        Public Property pField As String
        Public Property pLabel As String
        Public Property pColor As Color
        Public Property pColor2 As Color
        Public Property pSize As Single
        Public Property pSymbol As String
        Public Property lineType As String
    End Class

    ''' <summary>
    ''' Features drawn as points, vertical lines or bars on the chart, with their category styles.
    ''' MinHeight and MaxHeight cover both heights of every point; -1000000000 when none has one.
    ''' </summary>
    Public Class pPoint
        Public Property Name As String
        Public Property Type As String
        Public Property pointList As New List(Of sPoint)
        Public Property definitionList As New List(Of graphDefinition)

        Public ReadOnly Property MinHeight() As Double
            Get
                Dim v As Double = NO_DATA
                For Each p As sPoint In pointList
                    For Each h As Single In New Single() {p.pHeight, p.bHeight}
                        If h <> NO_DATA AndAlso (v = NO_DATA OrElse h < v) Then v = h
                    Next
                Next
                Return v
            End Get
        End Property

        Public ReadOnly Property MaxHeight() As Double
            Get
                Dim v As Double = NO_DATA
                For Each p As sPoint In pointList
                    For Each h As Single In New Single() {p.pHeight, p.bHeight}
                        If h <> NO_DATA AndAlso h > v Then v = h
                    Next
                Next
                Return v
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One intersection with another layer: a path whose X is the station and Y the height
    ''' (-1000000000 without data), its ARGB colour and its label.
    ''' </summary>
    Public Class sInter
        Public Property grPath As New GraphicsPath
        Public Property Color As Integer
        Public Property Description As String
    End Class

    ''' <summary>
    ''' The intersections of another layer with the profile named by Surface.
    ''' </summary>
    Public Class pInter
        Public Property Name As String
        Public Property Type As String
        Public Property Surface As String
        Public Property pointList As New List(Of sInter)
    End Class

    ''' <summary>
    ''' One zone of a sight line: its points (pList), the sight ray drawn with it (vList) and its
    ''' state (ES_LINESIGHT, ES_LINEOBSTRUCT or ES_DEPRESSION).
    ''' </summary>
    Public Structure sVisibility
        Public pList As List(Of PointF)
        Public vList As List(Of PointF)
        Public Description As String
    End Structure

    ''' <summary>
    ''' A series listed on the chart: its name, kind and legend icon. Two entries are equal when
    ''' their names are, so List.Contains finds a series by name.
    ''' </summary>
    Public Class layerDef
        Public Property pName As String
        Public Property pType As String
        Public Property pImage As Bitmap

        Public Sub New(ByVal name As String, ByVal kind As String, ByVal image As Bitmap)
            pName = name
            pType = kind
            pImage = image
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is layerDef AndAlso String.Equals(CType(obj, layerDef).pName, pName)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(pName Is Nothing, 0, pName.GetHashCode())
        End Function
    End Class

    ''' <summary>
    ''' What a label hit test found: the profile and the index of its label point.
    ''' </summary>
    Public Class labelDetails
        Public Property labelProfile As String
        Public Property labelIndex As Integer
    End Class

    ''' <summary>
    ''' The state of the chart pane: data extents, pixel placement and the data-to-pixel scales and
    ''' offsets (x = pxLeft + offsetX + station·scaleX; y = pxBottom + offsetY − height·scaleY).
    ''' </summary>
    Public Class chartDetails
        Public xMin, xMax, yMin, yMax As Double
        Public chartBase As Single
        Public paneWidth, paneHeight As Single
        Public pxLeft, pxTop, pxRight, pxBottom As Single
        Public midX, midY As Single
        Public scaleX, scaleY As Double
        Public offsetX, offsetY As Double
        Public zScaleAuto As Boolean
        Public userZScale As Double
    End Class
End Namespace
