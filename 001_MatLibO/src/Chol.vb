''' <summary>
''' Thrown when a matrix is found not positive definite: a pivot of the decomposition is not
''' larger than the sensitivity.
''' </summary>
Public Class MatrixInverseException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>
''' Cholesky decomposition A = L L^T of a symmetric positive-definite matrix. Only the lower
''' triangle and the diagonal of A are read, so a matrix whose upper triangle is left unreduced
''' decomposes the same. L is kept in the lower triangle of the held matrix, which is the given one
''' itself for DecomposeIP and a copy for New.
''' </summary>
Public Class Chol

    Private _l As Matrix
    Private _n As Integer

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Decomposes a copy of a; the matrix given is left as it is.
    ''' </summary>
    Public Sub New(a As Matrix, sensitivity As Double)
        Decompose(a.CopyMatrix(), sensitivity)
    End Sub

    ''' <summary>
    ''' Decomposes a in place: its lower triangle becomes L and its upper triangle zero.
    ''' </summary>
    Public Shared Function DecomposeIP(a As Matrix, sensitivity As Double) As Chol
        Dim c As New Chol()
        c.Decompose(a, sensitivity)
        Return c
    End Function

    ''' <summary>
    ''' A pivot (the diagonal term before its root is taken) at or below sensitivity means the
    ''' matrix is not positive definite, so sensitivity is the smallest pivot accepted.
    ''' </summary>
    Private Sub Decompose(a As Matrix, sensitivity As Double)
        _l = a
        _n = a.RowCount - 1
        Dim d As Double()() = _l.Data
        For j = 0 To _n
            Dim rowJ As Double() = d(j)
            Dim sum As Double = rowJ(j)
            For k = 0 To j - 1
                sum -= rowJ(k) * rowJ(k)
            Next
            If Not sum > sensitivity Then
                Throw New MatrixInverseException("Matrix is not positive definite")
            End If
            Dim diag As Double = Math.Sqrt(sum)
            rowJ(j) = diag
            For i = j + 1 To _n
                Dim rowI As Double() = d(i)
                Dim s As Double = rowI(j)
                For k = 0 To j - 1
                    s -= rowI(k) * rowJ(k)
                Next
                rowI(j) = s / diag
            Next
            For k = j + 1 To _n
                rowJ(k) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Solves A x = b by forward and back substitution; b is left as it is.
    ''' </summary>
    Public Function Solve(b As Vector) As Vector
        Dim d As Double()() = _l.Data
        Dim x(_n) As Double
        For i = 0 To _n
            Dim s As Double = b.Element(i)
            For k = 0 To i - 1
                s -= d(i)(k) * x(k)
            Next
            x(i) = s / d(i)(i)
        Next
        For i = _n To 0 Step -1
            Dim s As Double = x(i)
            For k = i + 1 To _n
                s -= d(k)(i) * x(k)
            Next
            x(i) = s / d(i)(i)
        Next
        Return New Vector(x, Vector.Type.Column)
    End Function

    ''' <summary>
    ''' Writes A^-1 = L^-T L^-1 over the held matrix and returns it. With lowerOnly the upper
    ''' triangle is left zero; else the inverse is mirrored into it.
    ''' </summary>
    Public Function InverseIP(lowerOnly As Boolean) As Matrix
        Dim d As Double()() = _l.Data
        ' L^-1 in place, lower triangle: its diagonal is 1 / L(i, i).
        For i = 0 To _n
            d(i)(i) = 1.0 / d(i)(i)
            For j = 0 To i - 1
                Dim s As Double = 0
                For k = j To i - 1
                    s -= d(i)(k) * d(k)(j)
                Next
                d(i)(j) = s * d(i)(i)
            Next
        Next
        ' (L^-T L^-1)(i, j) for j <= i sums over k >= i, so row i may be overwritten once row i
        ' is no longer read, walking from the top.
        For i = 0 To _n
            For j = 0 To i
                Dim s As Double = 0
                For k = i To _n
                    s += d(k)(i) * d(k)(j)
                Next
                d(i)(j) = s
            Next
        Next
        For i = 0 To _n
            For j = i + 1 To _n
                d(i)(j) = If(lowerOnly, 0, d(j)(i))
            Next
        Next
        Return _l
    End Function

    ''' <summary>
    ''' A^-1 as a new matrix; the decomposition is kept.
    ''' </summary>
    Public Function Inverse() As Matrix
        Dim keep As Matrix = _l
        _l = _l.CopyMatrix()
        Try
            Return InverseIP(False)
        Finally
            _l = keep
        End Try
    End Function

End Class
