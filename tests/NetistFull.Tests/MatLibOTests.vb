Imports MatLibO
Imports Xunit

Public Class MatLibOTests

    ' A = L L^T with L = [2 0 0; 6 1 0; -8 5 3]; A^-1 = [1777 -488 76; -488 136 -20; 76 -20 4] / 36.
    Private Shared Function Spd() As Matrix
        ' A new matrix on each call, so a test that writes into it leaves the others' copy intact.
        Return New Matrix(New Double(,) {{4, 12, -16}, {12, 37, -43}, {-16, -43, 98}})
    End Function

    ''' <summary>
    ''' Exact inverse; the denominator 36 is det A = det(L)² = (2·1·3)².
    ''' </summary>
    Private Shared ReadOnly Inv As Double(,) = {{1777 / 36.0, -488 / 36.0, 76 / 36.0}, {-488 / 36.0, 136 / 36.0, -20 / 36.0}, {76 / 36.0, -20 / 36.0, 4 / 36.0}}

    <Fact>
    Public Sub Cholesky_InverseAndSolve_MatchKnownValues()
        Dim a As Matrix = Spd()
        Dim inverse As Matrix = a.CholeskyDecomposition().Inverse()
        For i = 0 To 2
            For j = 0 To 2
                Assert.Equal(Inv(i, j), inverse(i, j), 9)
            Next
        Next
        ' The matrix decomposed is left as it was.
        Assert.Equal(37.0, a(1, 1))
        ' A x = b with x = (1, 2, 3).
        Dim x As Vector = a.CholeskyDecomposition().Solve(New Vector(New Double() {-20, -43, 192}, Vector.Type.Column))
        ' Row 3 of A times (1, 2, 3) is -16 - 86 + 294 = 192, the last entry of b.
        Assert.Equal(1.0, x(0), 9)
        Assert.Equal(2.0, x(1), 9)
        Assert.Equal(3.0, x(2), 9)
    End Sub

    <Fact>
    Public Sub DecomposeIP_ReadsLowerTriangleAndInvertsInPlace()
        ' The adjustment reduces only the lower triangle of its normal matrix.
        Dim a As Matrix = Spd()
        ' The upper triangle now holds junk. The result can equal the true inverse only if the
        ' decomposition reads the lower triangle alone.
        a(0, 1) = 999 : a(0, 2) = -5 : a(1, 2) = 7
        Dim returned As Matrix = Chol.DecomposeIP(a, 0.00000001).InverseIP(False)
        ' The in-place chain hands back the matrix it was given, not a copy.
        Assert.Same(a, returned)
        For i = 0 To 2
            For j = 0 To 2
                Assert.Equal(Inv(i, j), a(i, j), 9)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Cholesky_NotPositiveDefinite_Throws()
        ' Singular: the second row is twice the first.
        Dim singular As New Matrix(New Double(,) {{1, 2}, {2, 4}})
        ' Pivots 1, then 4 - 2² = 0, which falls at or below the sensitivity.
        Assert.Throws(Of MatrixInverseException)(Function() singular.CholeskyDecomposition(0.0000000001))
        Dim indefinite As New Matrix(New Double(,) {{1, 3}, {3, 1}})
        ' Second pivot 1 - 3² = -8 is negative, so the in-place form throws too.
        Assert.Throws(Of MatrixInverseException)(Function() Chol.DecomposeIP(indefinite, 0.0000000001))
        ' A pivot at or below the sensitivity counts as zero.
        Dim small As New Matrix(New Double(,) {{0.000001}})
        Assert.Throws(Of MatrixInverseException)(Function() small.CholeskyDecomposition(0.001))
    End Sub

    <Fact>
    Public Sub Matrix_SizesAreLastIndices_ProductAndTranspose()
        ' The constructor takes last indices: (1, 2) gives 2 rows and 3 columns.
        Dim a As New Matrix(1, 2)
        Assert.Equal(2, a.RowCount)
        Assert.Equal(3, a.ColumnCount)
        Dim b As New Matrix(New Double(,) {{1, 2, 3}, {4, 5, 6}})
        Dim c As New Matrix(New Double(,) {{7, 8}, {9, 10}, {11, 12}})
        Dim p As Matrix = b * c
        Assert.Equal(2, p.RowCount)
        Assert.Equal(2, p.ColumnCount)
        ' Row 1 of b by column 1 of c: 1·7 + 2·9 + 3·11 = 58.
        Assert.Equal(58.0, p(0, 0))
        Assert.Equal(64.0, p(0, 1))
        Assert.Equal(139.0, p(1, 0))
        Assert.Equal(154.0, p(1, 1))
        Dim t As Matrix = b.Transpose()
        Assert.Equal(3, t.RowCount)
        Assert.Equal(6.0, t(2, 1))
        ' A B^T and A^T B without building the transpose.
        Dim abt As Matrix = b.DotOtherTransposeMult(b)
        ' Rows 1 and 2 of b: 1·4 + 2·5 + 3·6 = 32.
        Assert.Equal(32.0, abt(0, 1))
        Dim atb As Matrix = b.DotThisTransposeMult(b)
        Assert.Equal(3, atb.RowCount)
        ' Columns 2 and 3 of b: 2·3 + 5·6 = 36.
        Assert.Equal(36.0, atb(1, 2))
        Dim v As Vector = b * New Vector(New Double() {1, 1, 1}, Vector.Type.Column)
        Assert.Equal(Vector.Type.Column, v.VectorType)
        Assert.Equal(15.0, v(1))
        ' c is 3×2, so c·c has inner sizes 2 and 3. xUnit's Assert.Throws matches the exact type,
        ' so the operator must throw System.Exception itself.
        Assert.Throws(Of Exception)(Function() c * c)
    End Sub

End Class
