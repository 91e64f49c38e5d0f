Imports App.Support

Namespace FenlaNia.ETprofile
    ''' <summary>
    ''' The chart's texts: log sources (appended to the control's name), the station label and its
    ''' messages, and the states of the sight-line zones.
    ''' </summary>
    Public Module ChartConstants
        Public Const ES_MWARNING As String = "Warning: "
        Public Const ES_CHARTINIT As String = ".initChart"
        Public Const ES_CHARTCONFIG As String = ".configChart"
        Public Const ES_CHARTX As String = ".ConfigAxisX"
        Public Const ES_CHARTY As String = ".ConfigAxisY"
        Public Const ES_CHARTEXT As String = ".calculateExtent"
        Public Const ES_CHARTBOUND As String = ".configExtent"
        Public Const ES_CHARTADDPROFILE As String = ".addProfile"
        Public Const ES_CHARTREMOVEPROFILE As String = ".removeProfile"
        Public Const ES_CHARTWHEEL As String = ".ChartMouseWheel"
        Public Const ES_CHARTZEXTENT As String = ".zoomAll"
        Public Const ES_CHARTGPOINT As String = ".ShowStationLabel"
        Public Const ES_CHARTSTATION As String = ".ComputeLabelPoints"
        Public Const ES_CHARTRPOINT As String = ".RemoveLabelPoint"
        Public Const ES_CHARTCPOINT As String = ".ClearLabelPoints"
        Public Const ES_CHARTLHITTEST As String = ".LabelHitTest"
        Public Const ES_TERRAFUNCTION As String = ".BuildVisibility"

        ' The station label: station, height and grade at the clicked station, one per line.
        Public Const ES_STATION As String = "Station: "
        Public Const ES_HEIGHT As String = "Height: "
        Public Const ES_GRADE As String = "Grade (%): "
        Public Const ES_SECTION As String = "Station"
        Public Const ES_SLAYERVISIBLE As String = "The active profile is hidden. Show it to read its stations."
        Public Const ES_SPROFILE As String = "There is no active profile to read stations from."

        ' Zone states of a sight line: visible, hidden behind the terrain, and without data. The
        ' chart, its symbology and the layout all compare with these.
        Public ReadOnly ES_LINESIGHT As String = ResourceStrings.GetString(50878)
        Public ReadOnly ES_LINEOBSTRUCT As String = ResourceStrings.GetString(50906)
        Public ReadOnly ES_DEPRESSION As String = ResourceStrings.GetString(50893)
    End Module
End Namespace
