Imports App.Support
Imports muWrapper
Imports Xunit

Public Class ExpressionEvaluatorTests
    Private Shared Function Cell(p As Parser, expr As String) As Single
        p.SetExpr(expr)
        Return ExpressionEvaluator.EvaluateCell(p, -9999.0F, "", "", "", "")
    End Function

    <Fact>
    Public Sub Evaluates_per_cell_with_precedence_variables_and_no_data()
        Dim a As New ParserVariable, p As Parser = ExpressionEvaluator.CreateParser(".")
        p.DefineVar("a", a) : a.Value = 3
        ' A result of -4 shows that the unary minus applies after the power: -(2^2).
        Assert.Equal(-4.0F, Cell(p, "-2^2"))
        ' Power is right-associative here: 2^(3^0) = 2, so 2+12-2/2*2 = 12; read left to right it
        ' would give 13.
        Assert.Equal(12.0F, Cell(p, "2+3*4-2^3^0/2*2"))
        Assert.Equal(1.0E+10F, Cell(p, "100000*100000"))
        Assert.Equal(3.0F, Cell(p, "(a>1)*a + (a<=1)*max(-1, -2, -3)"))
        a.Value = 0.5
        ' There is no new SetExpr: a = 0.5 flips the comparisons, giving 0 + 1*max(-1, -2, -3) =
        ' -1.
        Assert.Equal(-1.0F, ExpressionEvaluator.EvaluateCell(p, -9999.0F, "", "", "", ""))
        ' The square root of -0.5 and a division by zero both give the no-data value.
        Assert.Equal(-9999.0F, Cell(p, "sqrt(a-1)"))
        Assert.Equal(-9999.0F, Cell(p, "a/0"))
        ' A comma as decimal separator moves the argument separator to ";".
        Dim pc As Parser = ExpressionEvaluator.CreateParser(",")
        ' Here "1,5" is 1.5, so the call is min(3; 4), and 3 - 0.5 = 2.5.
        Assert.Equal(2.5F, Cell(pc, "min(1,5*2;4)-0,5"))
    End Sub

    <Fact>
    Public Sub Bad_expressions_throw_and_give_no_data()
        Dim p As Parser = ExpressionEvaluator.CreateParser(".")
        p.DefineVar("a", New ParserVariable)
        Assert.ThrowsAny(Of Exception)(Sub() p.SetExpr("a+*2"))
        p.SetExpr("a+b")
        Assert.ThrowsAny(Of Exception)(Sub() p.Eval())
        ' Where Eval throws, EvaluateCell returns the no-data value instead.
        Assert.Equal(-9999.0F, ExpressionEvaluator.EvaluateCell(p, -9999.0F, "", "", "", ""))
    End Sub
End Class
