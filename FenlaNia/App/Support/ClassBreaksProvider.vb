Imports System.Globalization

Namespace App.Support
''' <summary>
''' The slope classes of the TIN slope tool: a dictionary from each class's upper bound (ascending;
''' 1000000 is the open top class) to the class text that the core writes into the field "Value"
''' and that the slope renderer lists. A class holds the slopes above the bound before it, up to
''' and with its own bound.
''' </summary>
Module ClassBreaksProvider

    Public Const TopBound As Double = 1000000

    ''' <summary>
    ''' Reads a class-break file. The file is plain text, one class per line: the class's upper
    ''' bound (a number with a decimal point, in the slope unit chosen), optionally followed by a
    ''' comma and the class text; without a text the class is "lower - upper" as the renderer
    ''' labels it. Blank lines and lines starting with # are skipped. A line "degrees" or "percent"
    ''' names the unit of the bounds. The open top class (1000000, "> last bound") is added when the
    ''' file does not give it. Example:
    '''   degrees
    '''   8
    '''   20, moderate
    ''' gives 8 "0 - 8", 20 "moderate", 1000000 "> 20". Nothing is returned when the file cannot be
    ''' read, holds no bound, a bound is not a number or does not rise, or the file's unit is not
    ''' the one asked for (bPercent).
    ''' </summary>
    Public Function ET_GetClassBreaks(ByVal sFile As String, ByVal bPercent As Boolean) As SortedDictionary(Of Double, String)
        Try
            Dim breaks As New SortedDictionary(Of Double, String)
            Dim prev As Double = 0
            For Each sLine As String In IO.File.ReadAllLines(sFile)
                sLine = Trim(sLine)
                If sLine = "" OrElse sLine.StartsWith("#") Then Continue For
                Select Case LCase(sLine)
                    Case "degrees", "percent"
                        If (LCase(sLine) = "percent") <> bPercent Then Return Nothing
                        Continue For
                End Select
                Dim parts() As String = sLine.Split(New Char() {","c}, 2)
                Dim bound As Double
                If Not Double.TryParse(Trim(parts(0)), NumberStyles.Float, CultureInfo.InvariantCulture, bound) Then Return Nothing
                If breaks.Count > 0 AndAlso bound <= prev Then Return Nothing
                breaks.Add(bound, If(parts.Length > 1, Trim(parts(1)), ClassText(prev, bound)))
                prev = bound
            Next
            If breaks.Count = 0 Then Return Nothing
            If prev < TopBound Then breaks.Add(TopBound, ClassText(prev, TopBound))
            Return breaks
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The default classes: 0-5, 5-10, 10-15, 15-20, 20-30, 30-45 and above 45 degrees, or 0-5,
    ''' 5-10, 10-15, 15-25, 25-50, 50-100 and above 100 percent.
    ''' </summary>
    Public Function ET_GetDefaultClassBreaks(ByVal bPercent As Boolean) As SortedDictionary(Of Double, String)
        Dim bounds() As Double = If(bPercent, New Double() {5, 10, 15, 25, 50, 100, TopBound}, New Double() {5, 10, 15, 20, 30, 45, TopBound})
        Dim breaks As New SortedDictionary(Of Double, String)
        Dim prev As Double = 0
        For Each bound As Double In bounds
            breaks.Add(bound, ClassText(prev, bound))
            prev = bound
        Next
        Return breaks
    End Function

    ''' <summary>The class text as the slope renderer labels it: "0 - 10", or "> 20" for the top class.</summary>
    Private Function ClassText(ByVal lower As Double, ByVal upper As Double) As String
        If upper = TopBound Then Return "> " & lower
        Return lower & " - " & upper
    End Function
End Module
End Namespace
