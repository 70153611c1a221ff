''' <summary>
''' Converts angles between degrees-minutes-seconds and decimal degrees, and supplies the
''' degree-to-radian factor. TryParseDMS turns text into up to three numbers and passes them to
''' Dms2Deg. Deg2Dms goes the other way, writing the degree sign, a quote and a double quote, which
''' TryParseDMS strips again when reading.
''' </summary>
Public Class Degree
    'PARSING VALUES (static)
    Public Const Deg2Rad As Double = Math.PI / 180
    Public Shared Function TryParseDMS(ByVal value As String, ByVal max As Integer, ByRef result As Double) As Boolean
        value = value.Replace(Chr(176), " ")
        value = value.Replace("'", " ")
        value = value.Replace("""", "")

        Dim separators() As Char = {" "}
        ' With a count of 3, anything after the second separator stays in the seconds item, so "10
        ' 20 30 40" fails the seconds parse.
        Dim items() As String = value.Split(separators, 3, StringSplitOptions.RemoveEmptyEntries)
        If items.Length = 0 Then Return False
        Dim degrees, minutes As Integer
        Dim seconds As Double
        If items.Length > 0 Then
            If Not Integer.TryParse(items(0), degrees) Then Return False
            ' The bound is exclusive and applies to the absolute value: with max = 360, 359
            ' passes, but 360 and -360 fail.
            If Math.Abs(degrees) >= max Then Return False
        End If
        If items.Length > 1 Then
            If Not Integer.TryParse(items(1), minutes) Then Return False
            If Not (minutes >= 0 And minutes < 60) Then Return False
        End If
        If items.Length > 2 Then
            If Not Double.TryParse(items(2), seconds) Then Return False
            If Not (seconds >= 0 And seconds < 60) Then Return False
        End If
        ' The sign comes from the text, not from the parsed number, so "-0 30" still yields -0.5
        ' although degrees parses as 0.
        result = Dms2Deg(degrees, minutes, seconds, Char.ToString(items(0)(0)) = "-")
        Return True
    End Function
    'degrees--minutes--seconds transform
    Public Shared Function Dms2Deg(ByVal degrees As Integer, ByVal minutes As Integer, ByVal seconds As Double, _
                                    Optional ByVal negative As Boolean = False) As Double

        Dim _ReturnValue As Double

        ' Only the negative flag sets the sign. For example, 10, 30, 36 gives 10 + 0.5 + 0.01 =
        ' 10.51.
        _ReturnValue = Math.Abs(degrees) + minutes / 60 + seconds / 3600

        If negative Then
            _ReturnValue = _ReturnValue * -1
        End If

        Return _ReturnValue
    End Function
    'degree to degreesminutes--seconds
    Public Shared Function Deg2Dms(ByVal degrees As Double, ByVal secDigits As Integer) As String
        'check values
        If Double.IsNaN(degrees) Or Double.IsInfinity(degrees) Then Return "NaN"
        'local decleration
        Dim isNegative As Boolean
        Dim iDegrees As Integer
        Dim iMinutes As Integer
        Dim dSeconds As Double
        'decide - keep negHem
        isNegative = (degrees < 0)
        degrees = Math.Abs(degrees)
        'result
        iDegrees = Math.Floor(degrees)
        degrees -= iDegrees : degrees *= 60
        iMinutes = Math.Floor(degrees)
        degrees -= iMinutes : degrees *= 60
        dSeconds = Math.Round(degrees, secDigits)
        ' Rounding can reach 60 and carry upward. For 29.99999999 with 2 digits, the seconds round
        ' to 60 and the minutes reach 60, so the result is 30°0'0".
        If dSeconds = 60 Then dSeconds = 0 : iMinutes += 1
        If iMinutes = 60 Then iMinutes = 0 : iDegrees += 1
        'return
        If isNegative Then
            ' The format shows at most five decimals and drops trailing zeros, whatever secDigits
            ' asks for.
            Return String.Format("-{0}{1}{2}{3}{4:0.#####}{5}", _
                        iDegrees, Chr(176), iMinutes, "'", dSeconds, """")
        Else
            Return String.Format("{0}{1}{2}{3}{4:0.#####}{5}", _
                        iDegrees, Chr(176), iMinutes, "'", dSeconds, """")
        End If
    End Function
End Class
