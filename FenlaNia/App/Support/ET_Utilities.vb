' Converts stored text into typed settings: a workspace kind from the end of a connection path,
' and drawing enumerations (dash, fill, hatch, gradient, font, unit, symbol) from saved style
' strings, plus a random colour. Each converter compares its input against ResourceStrings.uj
' entries, so saved text must equal those entries exactly. In the style converters, an unmatched
' string or a caught exception falls through to End Function and returns the enumeration's zero
' value. The random generator is the only state kept between calls.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Configuration.Install

Namespace App.Support
Module WorkspaceTypeModule

    '**********************************************************************************************
    ' ET_GetWSType
    '
    ' Purpose: Determine type of workspace based on the connection string for the workspace
    '
    '**********************************************************************************************
    Function ET_GetWSType(ByVal sPath As String) As String
        Try
            ' The one-character suffix test runs before the extension checks and wins over them; a
            ' match is logged and returns the same value as the error path.
            If Right(sPath, 1) = ResourceStrings.uj(3119) Then
                LogWriter.ET_WriteLogEntry(ResourceStrings.uj(35124), ResourceStrings.uj(35197), False)
                Return ResourceStrings.uj(5167)
            End If
            ' Only the last four characters are uppercased and compared, so the case labels match
            ' only if they are held in upper case. A path shorter than four characters is compared
            ' whole, because Right then returns the entire string.
            Select Case UCase(Right(sPath, 4))
                Case ResourceStrings.uj(35106)
                    Return ResourceStrings.uj(2700)
                Case ResourceStrings.uj(35115)
                    Return ResourceStrings.uj(2792)
                Case ResourceStrings.uj(35222)
                    Return ResourceStrings.uj(34800)
                Case Else
                    ' Any ending that matches no label gets this fallback, which differs from the
                    ' value returned for the suffix match or an error.
                    Return ResourceStrings.uj(35231)
            End Select

        Catch ex As Exception
            ' Inside the Catch, Err.Description carries the caught exception's message, and the
            ' version string is appended to the log text.
            LogWriter.ET_WriteLogEntry(ResourceStrings.uj(3849) & Err.Description & GeoHelpers.ET_GetVerString(), ResourceStrings.uj(35197), False)
            Return ResourceStrings.uj(5167)
        End Try
    End Function
End Module

Module StyleParsingModule
    ''' <summary>
    ''' One generator is shared by every GetRandomColor call, so successive calls continue a single
    ''' sequence instead of starting a new one each time.
    ''' </summary>
    Private rndColor As New Random

    ''' <summary>
    ''' With no Case Else, an unmatched string reaches End Function and returns 0, which is
    ''' DashStyle.Solid, the default the comment names.
    ''' </summary>
    Public Function getDashStyle(ByVal dashString As String) As System.Drawing.Drawing2D.DashStyle
        'converts saved style to correct enumeration for dashstyle, default to solid
        Try
            Select Case dashString
                Case ResourceStrings.uj(51011)
                    Return Drawing2D.DashStyle.Solid
                Case ResourceStrings.uj(51022)
                    Return Drawing2D.DashStyle.Dash
                Case ResourceStrings.uj(51031)
                    Return Drawing2D.DashStyle.Dot
                Case ResourceStrings.uj(51038)
                    Return Drawing2D.DashStyle.DashDot
                Case ResourceStrings.uj(51053)
                    Return Drawing2D.DashStyle.DashDotDot
            End Select
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Unmatched text returns whichever fillType member has the value 0. The solid key is the same
    ''' one getDashStyle uses for its solid case.
    ''' </summary>
    Public Function getFillStyle(ByVal fillString As String) As FenlaNia.ETprofile.fillType
        'converts saved style to correct enumeration for profile FillStyle

        Try
            Select Case fillString
                Case ResourceStrings.uj(51011)
                    Return FenlaNia.ETprofile.fillType.Solid
                Case ResourceStrings.uj(51074)
                    Return FenlaNia.ETprofile.fillType.None
                Case ResourceStrings.uj(51083)
                    Return FenlaNia.ETprofile.fillType.Hatch
                Case ResourceStrings.uj(51094)
                    Return FenlaNia.ETprofile.fillType.Gradient
            End Select
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Unmatched text returns 0, which is HatchStyle.Horizontal. The first four keys are the same
    ''' ones getGradientStyle reads, so one saved orientation string can drive both a hatch and a
    ''' gradient.
    ''' </summary>
    Public Function getHatchStyle(ByVal hatchString As String) As System.Drawing.Drawing2D.HatchStyle
        'converts saved progile style to enumeration to be used for hatchstyle
        Try
            Select Case hatchString
                Case ResourceStrings.uj(51111)
                    Return Drawing2D.HatchStyle.Horizontal
                Case ResourceStrings.uj(51132)
                    Return Drawing2D.HatchStyle.Vertical
                Case ResourceStrings.uj(51149)
                    Return Drawing2D.HatchStyle.ForwardDiagonal
                Case ResourceStrings.uj(51180)
                    Return Drawing2D.HatchStyle.BackwardDiagonal
                Case ResourceStrings.uj(51213)
                    Return Drawing2D.HatchStyle.Cross
                Case ResourceStrings.uj(51224)
                    Return Drawing2D.HatchStyle.DiagonalCross
            End Select
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Unmatched text returns 0, which is LinearGradientMode.Horizontal. Cross patterns have no
    ''' gradient counterpart, so those hatch keys fall through to the default here.
    ''' </summary>
    Public Function getGradientStyle(ByVal gradientString As String) As System.Drawing.Drawing2D.LinearGradientMode
        'converts saved progile style to  linear gradient mode enumeration 
        Try
            Select Case gradientString
                Case ResourceStrings.uj(51111)
                    Return Drawing2D.LinearGradientMode.Horizontal
                Case ResourceStrings.uj(51132)
                    Return Drawing2D.LinearGradientMode.Vertical
                Case ResourceStrings.uj(51149)
                    Return Drawing2D.LinearGradientMode.ForwardDiagonal
                Case ResourceStrings.uj(51180)
                    Return Drawing2D.LinearGradientMode.BackwardDiagonal
            End Select
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' FromArgb with three arguments fixes alpha at 255, so the colour is always opaque. Each
    ''' channel is a random byte from 0 to 255; for example, bytes 12, 200 and 7 give
    ''' Color.FromArgb(255, 12, 200, 7).
    ''' </summary>
    Public Function GetRandomColor() As Color
        Try
            'Make a buffer to store three bytes. 
            Dim random_bytes(2) As Byte

            'Put three random bytes into the array. 
            rndColor.NextBytes(random_bytes)

            'Convert the bytes into a color. 
            Return Color.FromArgb( _
                random_bytes(0), _
                random_bytes(1), _
                random_bytes(2))
        Catch ex As Exception
        End Try
    End Function
    Public Function getFontStyle(ByVal fontString As String) As System.Drawing.FontStyle
        'converts concatenated font style to enumeration, default to regular
        Try
            Dim asStyle() As String
            Dim sTemp As String
            ' Starts at 0, which is FontStyle.Regular, so input with no recognised token returns
            ' Regular.
            Dim fsFontStyle As FontStyle

            ' An empty input gives one empty piece that matches no case. Each piece is trimmed
            ' before comparison, so spaces around the separator do not matter.
            asStyle = Split(fontString, ResourceStrings.uj(51352))

            'parse each type out of the components
            For Each sTemp In asStyle
                Select Case Trim(sTemp)
                    Case ResourceStrings.uj(35511)
                        ' Regular is 0, so this Xor leaves the flags unchanged.
                        fsFontStyle = fsFontStyle Xor System.Drawing.FontStyle.Regular
                    Case ResourceStrings.uj(51355)
                        ' Xor toggles a flag rather than setting it, so a token listed twice
                        ' cancels itself. For example, Bold then Bold returns Regular, while Bold
                        ' then Italic gives 1 Xor 2 = 3, which is Bold Or Italic.
                        fsFontStyle = fsFontStyle Xor System.Drawing.FontStyle.Bold
                    Case ResourceStrings.uj(51364)
                        fsFontStyle = fsFontStyle Xor System.Drawing.FontStyle.Italic
                    Case ResourceStrings.uj(51377)
                        fsFontStyle = fsFontStyle Xor System.Drawing.FontStyle.Strikeout
                    Case ResourceStrings.uj(51396)
                        fsFontStyle = fsFontStyle Xor System.Drawing.FontStyle.Underline
                End Select
            Next

            'return the style
            Return fsFontStyle
        Catch e As Exception

        End Try
    End Function
    ''' <summary>
    ''' Unmatched text returns 0, which is GraphicsUnit.World, so the explicit World case gives the
    ''' same result as the fall-through.
    ''' </summary>
    Public Function getGraphicsUnit(ByVal unitString As String) As System.Drawing.GraphicsUnit
        'convert the string to its enumerated graphicsunit equivalent, default to world
        Try
            Select Case unitString
                Case ResourceStrings.uj(51415)
                    Return System.Drawing.GraphicsUnit.Display
                Case ResourceStrings.uj(51430)
                    Return System.Drawing.GraphicsUnit.Document
                Case ResourceStrings.uj(51447)
                    Return System.Drawing.GraphicsUnit.Inch
                Case ResourceStrings.uj(51456)
                    Return System.Drawing.GraphicsUnit.Millimeter
                Case ResourceStrings.uj(51477)
                    Return System.Drawing.GraphicsUnit.Pixel
                Case ResourceStrings.uj(3023)
                    Return System.Drawing.GraphicsUnit.Point
                Case ResourceStrings.uj(51488)
                    Return System.Drawing.GraphicsUnit.World
            End Select
        Catch e As Exception

        End Try
    End Function
    ''' <summary>
    ''' Unmatched text returns whichever symbolType member has the value 0.
    ''' </summary>
    Public Function getSymbolType(ByVal symbolString As String) As FenlaNia.ETprofile.symbolType
        'converts saved symbol string to enumeration

        Try
            Select Case symbolString
                Case ResourceStrings.uj(50998)
                    Return FenlaNia.ETprofile.symbolType.Circle
                Case ResourceStrings.uj(51251)
                    Return FenlaNia.ETprofile.symbolType.Diamond
                Case ResourceStrings.uj(51266)
                    Return FenlaNia.ETprofile.symbolType.Plus
                Case ResourceStrings.uj(51275)
                    Return FenlaNia.ETprofile.symbolType.Square
                Case ResourceStrings.uj(51288)
                    Return FenlaNia.ETprofile.symbolType.Star
                Case ResourceStrings.uj(51297)
                    Return FenlaNia.ETprofile.symbolType.Triangle
                Case ResourceStrings.uj(51314)
                    Return FenlaNia.ETprofile.symbolType.TriangleDown
                Case ResourceStrings.uj(51339)
                    Return FenlaNia.ETprofile.symbolType.XCross
            End Select
        Catch e As Exception

        End Try
    End Function
End Module

End Namespace
