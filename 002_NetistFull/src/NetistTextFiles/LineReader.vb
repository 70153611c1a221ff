Namespace NetistTextFiles
''' <summary>
''' Cursor over the tokens of one split line. Reads advance the index only on success, so a failed
''' read leaves the cursor on the same token to try another type.
''' </summary>
Public Class LineReader
    Private _index As Integer
    Private _line() As String

    ''' <summary>
    ''' _line stays Nothing here, so any read before LineToRead is set throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
        _index = 0
    End Sub
    'constructor. ITI ekei pou thelw
    Public Sub New(line() As String, Optional startingIndex As Integer = 0)
        _index = startingIndex
        _line = line
    End Sub

    ''' <summary>
    ''' goForward is not read; a match always advances the index.
    ''' </summary>
    Public Function NextStringIs(ByVal value As String, ByVal goForward As Boolean) As Boolean
        'if index >= array.length return falka
        If _index >= _line.Length Then Return False
        'diabazw thn timi apo ton pinaka, ean einai idia (case insesitibe me to string value an whai tote auksanw to _index kai epistrefw true
        Dim s As String = _line(_index)
        If String.Equals(value, s, StringComparison.OrdinalIgnoreCase) Then
            _index += 1 : Return True
        Else
            Return False
        End If
    End Function
    Public Function TryReadNextString(ByRef result As String) As Boolean
        'if index >= array.length return falka
        If _index >= _line.Length Then Return False
        'diabazw thn timi apo ton pinaka, ean einai string empty tote false
        Dim s As String = _line(_index)
        ' A blank token ends reading without advancing, so later tokens stay unreachable through
        ' the Try methods.
        If String.IsNullOrWhiteSpace(s) Or String.IsNullOrEmpty(s) Then Return False
        'se alla periptwsi epistrefw true kai h timh einai h diabasmenh
        result = s
        _index += 1
        Return True
    End Function
    Public Function TryReadNextDouble(ByRef result As Double) As Boolean
        'if index >= array.length return falka
        If _index >= _line.Length Then Return False
        'diabazw thn timi apo ton pinaka
        Dim s As String = _line(_index)
        'if empty or null then false
        If String.IsNullOrWhiteSpace(s) Or String.IsNullOrEmpty(s) Then
            Return False
        Else
            'ean einai kalo to string kanw doubletryparse, ean epituxei auxanw to index kai epistrefw true, ean xeri false
            If Double.TryParse(s, result) Then
                _index += 1
                Return True
            Else
                Return False
            End If
        End If
    End Function
    Public Function TryReadNextInt(ByRef result As Integer) As Boolean
        'if index >= array.length return falka
        If _index >= _line.Length Then Return False
        'diabazw thn timi apo ton pinaka
        Dim s As String = _line(_index)
        'if empty or null then false
        If String.IsNullOrWhiteSpace(s) Or String.IsNullOrEmpty(s) Then
            Return False
        Else
            'ean einai kalo to string kanw inttryparse, ean epituxei auxanw to index kai epistrefw true, ean xeri false
            If Integer.TryParse(s, result) Then
                _index += 1
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Searches the whole line, ignoring the current index.
    ''' </summary>
    Public Function LineContains(ByVal value As String) As Boolean
        'le3eis einai h ston pinaka?
        If _line.Contains(value, StringComparer.OrdinalIgnoreCase) Then Return True Else Return False
    End Function
    Public Function CheckGonValue(ByVal value As Double) As Boolean
        'ellegxw to value a9lila
        If value < 0 Or value > 400 Then Return False Else Return True
    End Function
    Public Function CheckDecDegreeValue(ByVal value As Double) As Boolean
        'ellexw to value 3 vathmwn
        If value < 0 Or value > 360 Then Return False Else Return True
    End Function
    Public Function CheckStandardDeviation(ByVal sd As Double, ByVal unit As Byte) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Assigning a new line resets the cursor to the first token.
    ''' </summary>
    Public WriteOnly Property LineToRead As String()
        Set(value As String())
            _line = value
            _index = 0
        End Set
    End Property

    Default Public ReadOnly Property StringAtIndex(index As Integer) As String
        Get
            ' An index past the end returns "" instead of throwing; a negative index still throws.
            If index < _line.Length Then
                Return _line(index)
            Else
                Return ""
            End If
        End Get
    End Property

End Class

End Namespace
