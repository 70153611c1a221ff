''' <summary>
''' Symmetric square matrix that keeps only the lower triangle, diagonal included, in one packed
''' array. Element (i,j) with i &gt;= j sits at _mp(i) + j, and the Element property swaps indices
''' when i &lt; j so both halves share one slot. As in Matrix, _size is the highest index and Size
''' adds one. MultiplyBySymmetric reads both operands through this mapping and returns a full dense
''' Matrix.
''' </summary>
Class SyMatrix
    Dim _data() As Double        ' Only the lower part of the matrix would be stored
    Dim _mp() As Integer         ' Stores the index from where the ith row of the lower part 
    '   of matrix starts
    Dim _size As Integer
#Region "Constructors"
    ''' <summary>
    ''' Offsets are running triangular sums: for size 2 (a 3x3 matrix) _mp becomes 0, 1, 3, 6 and
    ''' _data gets 6 slots, one per lower-triangle element.
    ''' </summary>
    Public Sub New(ByVal size As Integer)
        _size = size
        Dim j As Integer = 0
        _mp = New Integer(_size + 1) {}
        For r = 0 To _size + 1
            j = j + r
            _mp(r) = j
        Next
        ReDim _data((j - 1))
    End Sub
#End Region
#Region "Multiplication"
    ''' <summary>
    ''' For each (row, el), coeff is this(row, el) read from the lower triangle, and coeff times
    ''' b(el, i) is added to result(row, i); b(el, i) is read at bMp(el) + i when i &lt; el, else at
    ''' bMp(i) + el.
    ''' </summary>
    Public Function MultiplyBySymmetric(ByVal b As SyMatrix) As Matrix
        Dim bData() As Double = b.Data
        Dim bMp() As Integer = b.MappingPointers
        Dim resultMatrix As New Matrix(_size, _size)
        Dim resultData As Double()() = resultMatrix.Data
        For row = 0 To _size
            Dim resultRow As Double() = resultData(row)
            For el = 0 To _size
                If row > el Then
                    Dim coeff As Double = _data(_mp(row) + el)
                    Dim rowInd As Integer = bMp(el)
                    For i = 0 To _size
                        If i < el Then
                            resultRow(i) += coeff * bData(rowInd + i)
                        Else
                            resultRow(i) += coeff * bData(bMp(i) + el)
                        End If
                    Next
                Else
                    Dim coeff As Double = _data(_mp(el) + row)
                    Dim rowInd As Integer = bMp(el)
                    For i = 0 To _size
                        If i < el Then
                            resultRow(i) += coeff * bData(rowInd + i)
                        Else
                            resultRow(i) += coeff * bData(bMp(i) + el)
                        End If
                    Next
                End If
            Next
        Next

        Return resultMatrix
    End Function

#End Region

#Region "Operators"

    Default Public Property Element(ByVal i As Integer, ByVal j As Integer) As Double
        Get
            If (i > j) Then
                Return _data(_mp(i) + (j))
            Else
                Return _data(_mp(j) + (i))
            End If
        End Get
        Set(value As Double)
            If (i > j) Then
                _data(_mp(i) + (j)) = value
            Else
                _data(_mp(j) + (i)) = value
            End If
        End Set
    End Property
    Public ReadOnly Property Data() As Double()
        Get
            Return _data
        End Get
    End Property
    Public ReadOnly Property MappingPointers() As Integer()
        Get
            Return _mp
        End Get
    End Property
    Public ReadOnly Property Size() As Integer
        Get
            Return _size + 1
        End Get
    End Property
#End Region
End Class
