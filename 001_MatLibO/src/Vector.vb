Imports System.Text

Public Class Vector

#Region "Constructors"

    ''' <summary>
    ''' Creates a column vector of given size where all the elements
    ''' are set to zero.
    ''' </summary>
    ''' <param name="zbSize">Size of the vector</param>
    Public Sub New(ByVal zbSize As Integer)
        ' The argument is the last index, not the count, so New Double(zbSize) allocates zbSize +
        ' 1 elements. For example, New Vector(3) holds 4 zeros and Length returns 4.
        _data = New Double(zbSize) {}
        _size = zbSize
        _type = Type.Column
    End Sub

    ''' <summary>
    ''' Creates a vector of given size wht  all the elements
    ''' are set to zero.
    ''' </summary>
    ''' <param name="zbSize">Size of the vector</param>
    ''' <param name="type">Type, column or row</param>
    Public Sub New(ByVal zbSize As Integer, ByVal type As Type)
        _data = New Double(zbSize) {}
        _size = zbSize
        _type = type
    End Sub

    ''' <summary>
    ''' Creates a new vector from the given array in args.
    ''' !!! THE VECTOR IS COPY BY REFERENCE !!!
    ''' </summary>
    ''' <param name="data">Array to be converted to the vector</param>
    Public Sub New(ByVal data As Double(), Optional ByVal type As Type = Type.Row)
        ' The array is kept, not copied, so later writes through either the array or this vector
        ' show up in both.
        _data = data
        ' _size is always the last valid index. An empty array gives -1, which makes Length 0 and
        ' every loop to _size run zero times.
        _size = data.Length - 1
        _type = type
    End Sub

#End Region
    Private _size As Integer

    Private _data As Double()

    Private _type As Type

#Region "Checks"

    ''' <summary>
    ''' Both length and row/column type must match, otherwise an exception is thrown before any
    ''' element is touched.
    ''' </summary>
    Private Sub CheckDimAndType(ByVal a As Vector, ByVal b As Vector)
        If a.Length <> b.Length Then
            Throw New Exception("Vector dimensions do not agree")
        End If
        If a.VectorType <> b.VectorType Then
            Throw New Exception("Vector types do not agree")
        End If
    End Sub

#End Region
    Public Enum Type
        Row
        Column
        ColumnVector = Column
    End Enum
#Region "Element-wise operations"

#Region "Add, Subtract"

    ''' <summary>
    ''' Adds the two vectors.
    ''' </summary>
    ''' <param name="b">Vector to be added to current</param>
    ''' <returns>Result of the addition</returns>
    Public Function Add(ByVal b As Vector) As Vector
        CheckDimAndType(Me, b)

        Dim result As New Vector(_size, _type)
        Dim resultData = result.Data
        Dim firstData = _data
        Dim secondData = b.Data

        For position = 0 To _size
            resultData(position) = firstData(position) + secondData(position)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds another vector to the current one.
    ''' Result is stored in the current vector.
    ''' </summary>
    ''' <param name="b">Vector to be added</param>
    Public Sub AddSame(ByVal b As Vector)
        ' The result is written into _data in place, so any vector or array sharing this array
        ' also sees the change.
        CheckDimAndType(Me, b)

        Dim firstData = _data
        Dim secondData = b.Data
        For position = 0 To _size
            firstData(position) += secondData(position)
        Next
    End Sub

    ''' <summary>
    ''' Subtract the given vector from the current one.
    ''' </summary>
    ''' <param name="b">Vector to subtract</param>
    ''' <returns>Result of the subtraction</returns>
    Public Function Subtract(ByVal b As Vector) As Vector
        CheckDimAndType(Me, b)

        Dim result As New Vector(_size, _type)
        Dim resultData = result.Data
        Dim firstData = _data
        Dim secondData = b.Data

        For position = 0 To _size
            resultData(position) = firstData(position) - secondData(position)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Subtract the given vector from current vector.
    ''' Result is stored in current vector.
    ''' </summary>
    ''' <param name="b">Vector to subtract</param>
    Public Sub SubtractSame(ByVal b As Vector)
        CheckDimAndType(Me, b)

        Dim firstData = _data
        Dim secondData = b.Data
        For position = 0 To _size
            firstData(position) -= secondData(position)
        Next
    End Sub

#End Region

#Region "Scale Multiplication"

    ''' <summary>
    ''' Multiplicates the vector by the scalar
    ''' </summary>
    ''' <param name="scalar">Scalar value</param>
    ''' <returns>Resulting vector</returns>
    Public Function Multiply(ByVal scalar As Double) As Vector

        Dim result As New Vector(_size, _type)
        Dim firstData = _data
        Dim resultData = result.Data

        For position = 0 To _size
            resultData(position) = firstData(position) * scalar
        Next

        Return result
    End Function

    ''' <summary>
    ''' Performs scale multiplication. Result is stored in current vector.
    ''' </summary>
    ''' <param name="scalar">Scalar value</param>
    Public Sub MultiplySame(ByVal scalar As Double)
        Dim firstData = _data
        For position = 0 To _size
            firstData(position) *= scalar
        Next
    End Sub

#End Region

#End Region

#Region "Dot Multiply"

    ''' <summary>
    ''' Dot product for inner and outer product.
    ''' Used for prelevo implementation.
    ''' </summary>
    ''' <param name="b">Vector to be operated with</param>
    Public Function DotMultiply(ByVal b As Vector)

        If _type = b.VectorType Then
            Throw New Exception("Cannot multiply same type vectors")
        End If

        ' Lengths are checked only for the inner product. The outer product accepts any pair of
        ' lengths.
        If _type = Type.Row And _size <> b.Length - 1 Then
            Throw New Exception("Inner product dimensions mismatch")
        End If

        Dim firstData = _data
        Dim secondData = b.Data
        Dim position As Integer

        If _type = Type.Row Then
            Dim sum = 0.0#
            For position = 0 To _size
                sum += firstData(position) * secondData(position)
            Next
            Return sum
        Else
            ' Both arguments are last indices, following the same convention as the vector
            ' constructors. b.Length - 1 is the last index of b.
            Dim result As New Matrix(_size, b.Length - 1)
            Dim resultData = result.Data
            ' The upper bound of Parallel.For is exclusive, so _size + 1 covers every row. Each
            ' iteration writes only its own row i, so no two iterations write the same element.
            Parallel.For(0, _size + 1,
                         Sub(i)
                             Dim tmp = firstData(i)
                             Dim rresults = resultData(i)
                             For j = 0 To b.Length - 1
                                 rresults(j) = tmp * secondData(j)
                             Next
                         End Sub)
            Return result
        End If
    End Function

#Region "Matrix Multiplications"

    Public Function DotMultiply(ByVal b As Matrix) As Vector

        If _type = Type.Column Then
            Throw New Exception("Cannot multiply column with matrix by left.")
        End If

        ' The row vector's length must equal the matrix row count. For example, a 2-element row
        ' times a 2x3 matrix gives a 3-element row.
        If _size <> b.RowCount - 1 Then
            Throw New Exception("Dimension mismatch.")
        End If

        ' The new vector starts at zero, which the += below relies on to accumulate the sums.
        Dim result As New Vector(b.ColumnCount - 1, Type.Row)
        Dim resultData = result.Data
        Dim firstData = _data
        Dim secondData = b.Data

        For i = 0 To _size
            Dim ai = firstData(i)
            ' secondData(i) is row i of the matrix. Row i is scaled by element i of this vector
            ' and summed into the result.
            Dim br = secondData(i)
            For j = 0 To b.ColumnCount - 1
                resultData(j) += ai * br(j)
            Next
        Next
        Return result
    End Function

#End Region

#Region "Displaying"

    ''' <summary>
    ''' Creates a string containing a vector with elements separated
    ''' by tabs for a row vector or by new lines for a column vector.
    ''' Each element is formatted with the given format.
    ''' </summary>
    ''' <param name="format">Specifies the format</param>
    ''' <returns>Vectoras u string</returns>
    Public Function ToMultiString(Optional ByVal format As String = "0.00") As String
        Dim result As New StringBuilder()
        Dim vectorData As Double() = _data

        Try
            Dim s = (0.0#).ToString(format)
        Catch ex As Exception
            Throw New Exception("Wrong format entered")
        End Try

        If _type = Type.Column Then
            For i = 0 To _size - 1
                result.Append(vectorData(i).ToString(format)).AppendLine()
            Next
            ' The last element is appended outside the loop, so no trailing newline or tab is
            ' written.
            result.Append(vectorData(_size).ToString(format))
        Else
            For j = 0 To _size - 1
                result.Append(vectorData(j).ToString(format)).Append(vbTab)
            Next
            result.Append(vectorData(_size).ToString(format))
        End If
        Return result.ToString()
    End Function

#End Region

#End Region

#Region "Transpose"

    ''' <summary>
    ''' Transpose this vector. Columnt to row and vice versa.
    ''' </summary>
    ''' <returns>Transposed vector</returns>
    ''' <remarks>Be careful as it returns the same data...</remarks>
    Public Function Transpose() As Vector
        If _type = Type.Row Then
            ' The new vector shares _data with this one, so changing elements of either changes
            ' both. Only the type differs.
            Return New Vector(_data, Type.Column)
        Else
            Return New Vector(_data, Type.Row)
        End If
    End Function

#End Region

#Region "Cloning and Array Transformation"

    ''' <summary>
    ''' <para>Returns the data of this Vector as an array.</para>
    ''' </summary>
    ''' <returns>Array of doubles</returns>
    Public Function ToDoubleArray() As Double()

        ' This is the internal array itself, so writing to it changes the vector.
        Dim doublies As Double() = _data
        Return doublies

    End Function

#End Region

#Region "Sub Vectors"

    ''' <summary>
    ''' Adds another vector to this vector. Addition takes place 
    ''' form FROM index to TO index on the CURRENT vector. It starts with 0 from
    ''' the argument vector!
    ''' </summary>
    ''' <param name="subVector">Vector to be added</param>
    ''' <param name="fromIndex">Start index --- zero based</param>
    ''' <param name="toIndex">Stop index --- zero based</param>
    Public Sub AddSubVector(ByVal subVector As Vector, ByVal fromIndex As Integer, ByVal toIndex As Integer)

        Dim firstData = _data
        Dim secondData = subVector.Data
        Dim secondData_Position = 0
        For i = fromIndex To toIndex
            firstData(i) += secondData(secondData_Position)
            secondData_Position += 1
        Next

    End Sub

    ''' <summary>
    ''' Creates a sub-vector from a bigger vector. Start and stop
    ''' are given.
    ''' </summary>
    ''' <param name="fromIndex">Start index - zero based</param>
    ''' <param name="toIndex">Stop index - zero based</param>
    ''' <returns>A sub-vector</returns>
    Public Function GetSubVector(ByVal fromIndex As Integer, ByVal toIndex As Integer) As Vector

        ' toIndex - fromIndex is passed as the last index, so the result holds toIndex - fromIndex
        ' + 1 elements. For example, 2..4 copies 3 elements. The values are copied, so the result
        ' does not share data with this vector.
        Dim result As New Vector(toIndex - fromIndex, _type)
        Dim vectorData = _data
        Dim resultData = result.Data
        Dim resultPosition = 0
        For i = fromIndex To toIndex
            resultData(resultPosition) = vectorData(i)
            resultPosition += 1
        Next

        Return result

    End Function

#End Region

#Region "Properties"

    Default Public Property Element(ByVal zbIndex As Integer) As Double
        Get
            Return _data(zbIndex)
        End Get
        Set(value As Double)
            _data(zbIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets vector's type
    ''' </summary>
    ''' <returns>Vector's type</returns>
    Public Property VectorType() As Type
        Get
            Return _type
        End Get
        Set(ByVal value As Type)
            ' Only the type flag changes, and the data stays as it is. This affects which branch
            ' DotMultiply takes.
            _type = value
        End Set
    End Property

    ''' <summary>
    ''' Gets vector's data in an array
    ''' </summary>
    ''' <returns>Data in the array</returns>
    Public ReadOnly Property Data() As Double()
        Get
            Return _data
        End Get
    End Property

    ''' <summary>
    ''' GET length of the vecotr
    ''' </summary>
    ''' <returns>vectors length</returns>
    Public ReadOnly Property Length() As Integer
        Get
            Return _size + 1
        End Get
    End Property

#End Region

#Region "Operators"

    Public Shared Operator +(ByVal a As Vector, ByVal b As Vector) As Vector
        Return a.Add(b)
    End Operator

    Public Shared Operator -(ByVal a As Vector, ByVal b As Vector) As Vector
        Return a.Subtract(b)
    End Operator

    ''' <summary>
    ''' The return type is Object because DotMultiply returns either a Double or a Matrix.
    ''' </summary>
    Public Shared Operator *(ByVal a As Vector, ByVal b As Vector)
        Return a.DotMultiply(b)
    End Operator

    Public Shared Operator *(ByVal a As Vector, ByVal b As Matrix) As Vector
        Return a.DotMultiply(b)
    End Operator

    Public Shared Operator *(ByVal scalar As Double, ByVal a As Vector) As Vector
        Return a.Multiply(scalar)
    End Operator

    Public Shared Operator *(ByVal a As Vector, ByVal scalar As Double) As Vector
        Return a.Multiply(scalar)
    End Operator

#End Region

#Region "Set Values"

    Public Sub Zero()
        ' The elements are cleared in place rather than replaced with a new array, so vectors
        ' sharing this array are zeroed too.
        For i = 0 To _size
            _data(i) = 0.0#
        Next
    End Sub

#End Region

End Class
