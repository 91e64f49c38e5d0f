' Stand-in for muWrapper, the .NET wrapper of the muParser math parser (outside code, not to be
' had here). It holds the members the raster calculator calls and hands the evaluation to NCalc
' (NuGet package NCalcSync), after turning muParser's syntax into NCalc's: "^" is the power,
' every number is a Double, comparisons give 1 or 0, and muParser's functions that NCalc lacks or
' writes otherwise are added.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports NCalc
Imports NCalc.Handlers

''' <summary>A value bound to a parser variable; the parser reads it at each Eval.</summary>
Public Class ParserVariable
    Public Property Value As Double
End Class

Public Class Parser
    Private ReadOnly m_Vars As New Dictionary(Of String, ParserVariable)
    Private m_DecSep As Char = "."c, m_ArgSep As Char = ","c
    Private m_Expr As Expression

    Private Shared Function Arg(ByVal f As FunctionData, ByVal i As Integer) As Double
        Return Convert.ToDouble(f.Evaluate(i), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Args(ByVal f As FunctionData) As Double()
        Return Enumerable.Range(0, f.Count).Select(Function(i) Arg(f, i)).ToArray()
    End Function

    ' muParser's functions that NCalc lacks or takes otherwise (log is the natural logarithm, rint
    ' rounds half to even, min/max/sum/avg take any number of arguments).
    Private Shared ReadOnly s_Functions As New Dictionary(Of String, ExpressionFunction) From {
        {"sinh", Function(f) Math.Sinh(Arg(f, 0))}, {"cosh", Function(f) Math.Cosh(Arg(f, 0))},
        {"tanh", Function(f) Math.Tanh(Arg(f, 0))}, {"log", Function(f) Math.Log(Arg(f, 0))},
        {"log2", Function(f) Math.Log(Arg(f, 0)) / Math.Log(2)}, {"rint", Function(f) Math.Round(Arg(f, 0))},
        {"min", Function(f) Args(f).Min()}, {"max", Function(f) Args(f).Max()},
        {"sum", Function(f) Args(f).Sum()}, {"avg", Function(f) Args(f).Average()}}

    Public Sub SetDecSep(ByVal cDecSep As Char)
        m_DecSep = cDecSep
    End Sub

    Public Sub SetArgSep(ByVal cArgSep As Char)
        m_ArgSep = cArgSep
    End Sub

    ''' <summary>Binds name to the variable itself: later changes of its Value count.</summary>
    Public Sub DefineVar(ByVal name As String, ByVal var As ParserVariable)
        m_Vars(name) = var
    End Sub

    ''' <summary>Parses expr; a syntax error throws here, an unknown name at Eval.</summary>
    Public Sub SetExpr(ByVal expr As String)
        Dim s As New StringBuilder
        For Each c As Char In expr
            If c = m_DecSep Then
                s.Append("."c)
            ElseIf c = m_ArgSep Then
                s.Append(","c)
            ElseIf c = "^"c Then
                s.Append("**")
            Else
                s.Append(c)
            End If
        Next
        ' Whole numbers become Doubles (2 -> 2.0), so no integer arithmetic overflows.
        Dim sNCalc As String = Regex.Replace(s.ToString(), "(?<![\w.]|[eE][+-])\d+(?![\w.])", "$0.0")
        m_Expr = New Expression(sNCalc, ExpressionOptions.IgnoreCaseAtBuiltInFunctions Or ExpressionOptions.AllowBooleanCalculation)
        If m_Expr.HasErrors() Then Throw New ArgumentException("Syntax error in """ & expr & """: " & m_Expr.Error.Message, m_Expr.Error)
        For Each fn In s_Functions
            m_Expr.Functions(fn.Key) = fn.Value
        Next
    End Sub

    ''' <summary>Evaluates the expression with the variables' current values.</summary>
    Public Function Eval() As Double
        If m_Expr Is Nothing Then Throw New InvalidOperationException("No expression set.")
        For Each v In m_Vars
            m_Expr.Parameters(v.Key) = v.Value.Value
        Next
        Return Convert.ToDouble(m_Expr.Evaluate(), CultureInfo.InvariantCulture)
    End Function
End Class
