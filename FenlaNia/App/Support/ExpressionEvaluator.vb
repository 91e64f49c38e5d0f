Imports muWrapper

Namespace App.Support
    ''' <summary>
    ''' The raster calculator's wrapper around the math parser: builds the parser for the user's
    ''' decimal separator and evaluates the expression for one cell.
    ''' </summary>
    Module ExpressionEvaluator

        ''' <summary>A parser reading numbers with decimalSeparator; a comma separator moves the
        ''' argument separator to ";", as the parser requires.</summary>
        Public Function CreateParser(ByVal decimalSeparator As String) As Parser
            Dim p As New Parser
            If Len(decimalSeparator) = 1 AndAlso decimalSeparator <> "." Then
                p.SetDecSep(CChar(decimalSeparator))
                If decimalSeparator = "," Then p.SetArgSep(";"c)
            End If
            Return p
        End Function

        ''' <summary>The expression's value for the variables' current values, or noData where
        ''' the evaluation fails or gives no finite Single. s1 to s4 are not read.</summary>
        Public Function EvaluateCell(ByVal p As Parser, ByVal noData As Single, ByVal s1 As String, ByVal s2 As String, _
                           ByVal s3 As String, ByVal s4 As String) As Single
            Dim r As Single
            Try
                r = CSng(p.Eval())
            Catch ex As Exception
                Return noData
            End Try
            If Single.IsNaN(r) OrElse Single.IsInfinity(r) Then Return noData
            Return r
        End Function
    End Module
End Namespace
