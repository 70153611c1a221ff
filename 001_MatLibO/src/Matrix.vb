' Dense matrix of doubles stored as a jagged array of row arrays, with element-wise arithmetic,
' scalar scaling, matrix-matrix and matrix-vector products, transposed products, sub-block copy
' and accumulate, and text output. Sizes are kept as the last valid index, so loops run 0 To
' _rowCount inclusive and Parallel.For calls pass _rowCount + 1 as their exclusive end, while
' RowCount and ColumnCount add one back to report true counts. AddSame, SubtractSame,
' MultiplySame, Zero and AddSubMatrix modify this instance in place, while the other operations
' build a new result. Parallel loops are used only where iterations write disjoint elements.
Imports System.Text

Public Class Matrix

#Region "Data"
    ' It is a zero based class, just to avoid confusions. If the new
    ' matrix is of dimensions 3x3, then it would be created as such :
    ' Dim temp As New Matrix(2, 2)
    Protected _rowCount As Integer     ' extra '1' for zero indexing
    ''' <summary>
    ''' Like _rowCount, this holds the highest column index, not the column count.
    ''' </summary>
    Protected _colCount As Integer
    ''' <summary>
    ''' Row-major jagged storage: _data(r) is row r, holding _colCount + 1 values.
    ''' </summary>
    Protected _data As Double()()
#End Region

    ''' <summary>
    ''' Arguments are the highest indices: New Matrix(2, 2) allocates 3 rows of 3 zeros, because VB
    ''' array bounds are inclusive.
    ''' </summary>
    Public Sub New(rows As Integer, columns As Integer)
        _rowCount = rows
        _colCount = columns
        _data = New Double(_rowCount)() {}
        For i = 0 To _rowCount
            _data(i) = New Double(_colCount) {}
        Next
    End Sub

    ''' <summary>
    ''' Takes input as the data for the object and constructs a new clone
    ''' </summary>
    ''' <param name="array"></param>
    Public Sub New(ByVal array As Double(,))
        ' GetLength returns counts, so one is subtracted to match the index-based fields; values
        ' are copied element by element, so the new matrix does not share storage with the 2-D
        ' array.
        Dim rows As Integer = array.GetLength(0) - 1
        Dim columns As Integer = array.GetLength(1) - 1

        _rowCount = rows
        _colCount = columns
        _data = New Double(rows)() {}

        For index = 0 To rows
            Dim row As Double() = New Double(columns) {}
            For col = 0 To columns
                row(col) = array(index, col)
            Next
            _data(index) = row
        Next
    End Sub

    Public Sub New(ByVal array As Double()())
        ' The jagged array is wrapped, not copied, so later writes through either reference are
        ' seen by both. The column count comes from row 0 only, so the array needs at least one
        ' row and rows are taken to be of equal length.
        _data = array
        _rowCount = array.Length - 1
        _colCount = array(0).Length - 1
    End Sub

#Region "Addition/Subtraction"
    ''' <summary>
    ''' Compares this instance with b (the a argument is not read) and throws on any size mismatch,
    ''' so when it returns the result is True. b's counts are turned back into indices by
    ''' subtracting one.
    ''' </summary>
    Private Function CheckDim(a As Matrix, b As Matrix) As Boolean
        Dim i As Boolean = True
        If _colCount <> b.ColumnCount - 1 Or _rowCount <> b.RowCount - 1 Then
            Throw New System.Exception("Matrix dimensions do not agree")
        End If
        Return i
    End Function
    Public Function Add(ByVal b As Matrix) As Matrix
        Dim a = Me
        CheckDim(a, b)

        Dim result As New Matrix(_rowCount, _colCount)
        Dim aData As Double()() = _data
        Dim bData As Double()() = b.Data
        Dim resultData As Double()() = result.Data
        ' Each parallel iteration reads and writes only row i, so rows need no locking; the end
        ' bound is exclusive, hence _rowCount + 1.
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim aRow As Double() = aData(i)
                         Dim bRow As Double() = bData(i)
                         Dim resultRow As Double() = resultData(i)
                         For j = 0 To _colCount
                             resultRow(j) = aRow(j) + bRow(j)
                         Next
                     End Sub)
        Return result
    End Function

    ''' <summary>
    ''' In-place sum: rows of this matrix are overwritten, so any Data reference held elsewhere sees
    ''' the change.
    ''' </summary>
    Public Sub AddSame(ByVal b As Matrix)
        Dim a = Me
        CheckDim(a, b)

        Dim aData As Double()() = _data
        Dim bData As Double()() = b.Data
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim aRow As Double() = aData(i)
                         Dim bRow As Double() = bData(i)
                         For j = 0 To _colCount
                             aRow(j) += bRow(j)
                         Next
                     End Sub)
    End Sub

    Public Function Subtract(ByVal b As Matrix) As Matrix
        Dim a = Me
        CheckDim(a, b)

        Dim result As New Matrix(_rowCount, _colCount)
        Dim aData As Double()() = _data
        Dim bData As Double()() = b.Data
        Dim resultData As Double()() = result.Data
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim aRow As Double() = aData(i)
                         Dim bRow As Double() = bData(i)
                         Dim resultRow As Double() = resultData(i)
                         For j = 0 To _colCount
                             resultRow(j) = aRow(j) - bRow(j)
                         Next
                     End Sub)
        Return result
    End Function

    Public Sub SubtractSame(ByVal b As Matrix)
        Dim a = Me
        CheckDim(a, b)

        Dim aData As Double()() = _data
        Dim bData As Double()() = b.Data

        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim aRow As Double() = aData(i)
                         Dim bRow As Double() = bData(i)
                         For j = 0 To _colCount
                             aRow(j) -= bRow(j)
                         Next
                     End Sub)
    End Sub
#End Region

#Region "Mulitplication with scalar"
    ''' <summary>
    ''' Both operator * overloads taking a Double land here, so the order of scalar and matrix does
    ''' not matter.
    ''' </summary>
    Public Function Multiply(ByVal scalar As Double) As Matrix
        Dim result As New Matrix(_rowCount, _colCount)
        Dim aData As Double()() = _data
        Dim resultData As Double()() = result.Data
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim resultRow As Double() = resultData(i)
                         Dim aRow As Double() = aData(i)
                         For j = 0 To _colCount
                             resultRow(j) = scalar * aRow(j)
                         Next
                     End Sub)
        Return result
    End Function

    Public Sub MultiplySame(ByVal scalar As Double)
        Dim myData As Double()() = _data
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim myRow As Double() = myData(i)
                         For j = 0 To _colCount
                             myRow(j) *= scalar
                         Next
                     End Sub)
    End Sub
#End Region

#Region "Multiplying Matrices"
    ''' <summary>
    ''' Computes this (m by n) times b (n by p) in i-j-k order: each a(i,j) is spread across row j
    ''' of b and accumulated into result row i, which starts at zero from allocation. For a 2x3
    ''' times 3x4 product, the result is New Matrix(1, 3), i.e. 2x4. Parallelising over i keeps each
    ''' iteration's writes in its own result row.
    ''' </summary>
    Public Function DotMultiplication(ByVal b As Matrix) As Matrix
        If _colCount <> b.RowCount - 1 Then
            Throw New System.Exception("Matrix dimensions do not agree")
        Else
            Dim result As Matrix = New Matrix(_rowCount, b.ColumnCount - 1)
            Dim aData As Double()() = _data
            Dim bData As Double()() = b.Data
            Dim resultData As Double()() = result.Data
            Dim max_i = _rowCount
            Dim max_j = _colCount
            Dim max_k = b.ColumnCount - 1
            ' changing inner two loops for serial performance
            Parallel.For(0, max_i + 1, _
                         Sub(i)
                             Dim aRow As Double() = aData(i)
                             Dim resultRow As Double() = resultData(i)
                             For j = 0 To max_j
                                 Dim bRow As Double() = bData(j)
                                 Dim aValue As Double = aRow(j)
                                 For k = 0 To max_k
                                     resultRow(k) += aValue * bRow(k)
                                 Next
                             Next
                         End Sub)
            Return result
        End If
    End Function
    ''' <summary>
    ''' Requires a column vector whose length equals ColumnCount; result element i is the dot
    ''' product of row i with the vector, written once by its own parallel iteration.
    ''' </summary>
    Public Function DotMultiplication(ByVal b As Vector) As Vector
        If b.VectorType <> Vector.Type.Column Then
            Throw New System.Exception("Cannot multiply row with matrix by right.")
        End If

        If b.Length - 1 <> _colCount Then
            Throw New System.Exception("Dimension mismatch.")
        End If

        Dim result As Vector = New Vector(_rowCount, Vector.Type.Column)
        Dim aData As Double()() = _data
        Dim bData As Double() = b.Data
        Dim resultData As Double() = result.Data
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim aRow As Double() = aData(i)
                         Dim sum As Double = 0
                         For j = 0 To _colCount
                             sum += aRow(j) * bData(j)
                         Next
                         resultData(i) = sum
                     End Sub)
        Return result
    End Function

    ''' <summary>
    ''' Forms A times B transposed without building the transpose: entry (i,k) is the dot product of
    ''' row i of A and row k of bt, so both need the same column count. A 2x3 and bt 4x3 give a 2x4
    ''' result.
    ''' </summary>
    Public Function DotOtherTransposeMult(ByVal bt As Matrix) As Matrix
        ' Result of this function = A * B(Transpose)
        If _colCount <> bt._colCount Then
            Throw New System.Exception("Matrix dimensions do not agree")
        Else
            Dim aData As Double()() = _data
            Dim btData As Double()() = bt._data
            Dim sum As Double
            ' The jagged array of a temporary zeroed matrix is kept and later wrapped by the
            ' jagged-array constructor, which shares it instead of copying.
            Dim resultData As Double()() = New Matrix(_rowCount, bt._rowCount)._data
            For i = 0 To _rowCount
                Dim aRow As Double() = aData(i)
                Dim resultRow As Double() = resultData(i)
                For k = 0 To bt._rowCount
                    sum = 0.0
                    Dim btRow As Double() = btData(k)
                    For j = 0 To _colCount
                        sum += aRow(j) * btRow(j)
                    Next
                    resultRow(k) = sum
                Next
            Next
            Return New Matrix(resultData)
        End If
    End Function

    ''' <summary>
    ''' Forms A transposed times B as a sum of outer products: for each shared row k, aRow(i) *
    ''' bRow(j) is added to result(i,j). Both need the same row count; A 3x2 and B 3x4 give a 2x4
    ''' result. Runs serially because every k touches every result row.
    ''' </summary>
    Public Function DotThisTransposeMult(ByVal b As Matrix) As Matrix
        ' Result of this function = A(Transpose) * B 
        If _rowCount <> b._rowCount Then
            Throw New System.Exception("Matrix dimensions do not agree")
        Else
            Dim aData As Double()() = _data
            Dim bData As Double()() = b._data
            Dim resultData As Double()() = New Matrix(_colCount, b._colCount)._data
            For k = 0 To _rowCount
                Dim aRow As Double() = aData(k)
                Dim bRow As Double() = bData(k)
                For i = 0 To _colCount
                    Dim resRow As Double() = resultData(i)
                    Dim aVal As Double = aRow(i)
                    For j = 0 To b._colCount
                        resRow(j) += aVal * bRow(j)
                    Next
                Next
            Next
            Return New Matrix(resultData)
        End If
    End Function
#End Region

#Region "Output Formats"
    Public Function ToMultiString(Optional ByVal format As String = "0.00") As String
        Dim strBuilder As New StringBuilder()
        Dim myData As Double()() = _data
        ' Formatting zero probes the format string; if that throws, a generic exception replaces
        ' the error before any output is built.
        Try
            Dim test As String = (0.0#).ToString(format)
        Catch ex As System.Exception
            Throw New System.Exception("Wrong format entered")
        End Try
        ' Columns are tab-separated; the last column is appended without a trailing tab and
        ' followed by a line break.
        For i = 0 To _rowCount
            Dim myRow As Double() = myData(i)
            For j = 0 To _colCount - 1
                strBuilder.Append(myRow(j).ToString(format))
                strBuilder.Append(vbTab)
            Next
            strBuilder.Append(myRow(_colCount).ToString(format)).AppendLine()
        Next
        Return strBuilder.ToString()
    End Function
#End Region

    ''' <summary>
    ''' Copies values into fresh storage, so the copy and this matrix change independently.
    ''' </summary>
    Public Function CopyMatrix() As Matrix
        Dim b As New Matrix(_rowCount, _colCount)
        Dim result As Double()() = b.Data
        Dim aData As Double()() = _data
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim aRow As Double() = aData(i)
                         Dim resultRow As Double() = result(i)
                         For j = 0 To _colCount
                             resultRow(j) = aRow(j)
                         Next
                     End Sub)
        Return b
    End Function

    Public Sub Zero()
        Parallel.For(0, _rowCount + 1, _
                     Sub(i)
                         Dim row As Double() = _data(i)
                         For j = 0 To _colCount
                             row(j) = 0
                         Next
                     End Sub)
    End Sub

    ''' <summary>
    ''' The result has ColumnCount rows and RowCount columns. Iteration x writes only column x of
    ''' the result, so parallel iterations never write the same element.
    ''' </summary>
    Public Function Transpose() As Matrix
        Dim c As New Matrix(_colCount, _rowCount)
        Dim resultData As Double()() = c._data
        Dim aData As Double()() = _data
        Parallel.For(0, _rowCount + 1, _
                     Sub(x)
                         Dim aRow As Double() = aData(x)
                         For y = 0 To _colCount
                             resultData(y)(x) = aRow(y)
                         Next
                     End Sub)
        Return c
    End Function

    Public Function GetRow(ByVal index As Integer) As Vector
        Dim aRow As Double() = _data(index)
        Dim v As New Vector(aRow, Vector.Type.Row)

        Return v
    End Function

    ''' <summary>
    ''' Builds a new array of RowCount values taken from the given column index of each row.
    ''' </summary>
    Public Function GetColumn(ByVal index As Integer) As Vector
        Dim aCol((_rowCount)) As Double
        For i = 0 To _rowCount
            aCol(i) = _data(i)(index)
        Next
        Dim vc As New Vector(aCol, Vector.Type.Column)
        Return vc
    End Function

    ''' <summary>
    ''' Adds subMatrix onto a block of this matrix with inclusive bounds; subMatrix element (0,0)
    ''' lands at (fromRow, fromColumn). For rows 2 to 3 and columns 1 to 2 a 2x2 block is added, so
    ''' subMatrix must have at least that many rows and columns.
    ''' </summary>
    Public Sub AddSubMatrix(subMatrix As Matrix, fromRow As Integer, toRow As Integer, fromColumn As Integer, toColumn As Integer)
        Dim aData = _data
        Dim bData = subMatrix.Data
        Dim rowIndex As Integer = 0
        Dim elIndex As Integer = 0
        For row = fromRow To toRow
            Dim aRow As Double() = aData(row)
            Dim bRow As Double() = bData(rowIndex)
            elIndex = 0
            For el = fromColumn To toColumn
                aRow(el) += bRow(elIndex)
                elIndex += 1
            Next
            rowIndex += 1
        Next

    End Sub

    ''' <summary>
    ''' Bounds are inclusive: toRow - fromRow is passed as the highest index, so rows 1 to 3 produce
    ''' New Matrix(2, ...) with three rows. Values are copied, so the result does not share storage
    ''' with this matrix.
    ''' </summary>
    Public Function GetSubMatrix(fromRow As Integer, toRow As Integer, fromColumn As Integer, toColumn As Integer) As Matrix
        Dim subM As New Matrix(toRow - fromRow, toColumn - fromColumn)
        Dim aData As Double()() = _data
        Dim subMdata As Double()() = subM.Data
        Dim rowIndex As Integer = 0
        Dim elIndex As Integer = 0
        For row = fromRow To toRow
            Dim aRow As Double() = aData(row)
            Dim subRow As Double() = subMdata(rowIndex)
            elIndex = 0
            For el = fromColumn To toColumn
                subRow(elIndex) = aRow(el)
                elIndex += 1
            Next
            rowIndex += 1
        Next
        Return subM
    End Function

#Region "Decomposition Methods"
    ''' <summary>
    ''' Hands this matrix and the sensitivity threshold to the Chol constructor, which does the
    ''' work.
    ''' </summary>
    Public Function CholeskyDecomposition(Optional ByVal sensitivity As Double = 0.0000000001) As Chol
        Return New Chol(Me, sensitivity)
    End Function

#End Region

#Region "Operators"
    ''' <summary>
    ''' Indices are zero-based and checked only by the underlying array bounds.
    ''' </summary>
    Default Public Property Element(row As Integer, column As Integer) As Double
        Get
            Return _data(row)(column)
        End Get
        Set(value As Double)
            _data(row)(column) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the internal jagged array itself, so writes through it change this matrix; the
    ''' arithmetic methods use it to reach another matrix's rows.
    ''' </summary>
    Public ReadOnly Property Data() As Double()()
        Get
            Return _data
        End Get
    End Property

    ''' <summary>
    ''' Converts the stored highest index back to a count.
    ''' </summary>
    Public ReadOnly Property RowCount() As Integer
        Get
            Return _rowCount + 1
        End Get
    End Property

    Public ReadOnly Property ColumnCount() As Integer
        Get
            Return _colCount + 1
        End Get
    End Property
#Region "Operators"
    ''' <summary>
    ''' These operators delegate to the named methods and so inherit their dimension checks and
    ''' exceptions.
    ''' </summary>
    Public Shared Operator +(a As Matrix, b As Matrix) As Matrix
        Return a.Add(b)
    End Operator
    Public Shared Operator -(a As Matrix, b As Matrix) As Matrix
        Return a.Subtract(b)
    End Operator
    Public Shared Operator *(a As Matrix, b As Matrix) As Matrix
        Return a.DotMultiplication(b)
    End Operator
    Public Shared Operator *(a As Matrix, b As Vector) As Vector
        Return a.DotMultiplication(b)
    End Operator
    Public Shared Operator *(scalar As Double, a As Matrix) As Matrix
        Return a.Multiply(scalar)
    End Operator
    Public Shared Operator *(a As Matrix, scalar As Double) As Matrix
        Return a.Multiply(scalar)
    End Operator

#End Region

#End Region
End Class
