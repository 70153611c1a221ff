''' <summary>
''' Describes a reference ellipsoid by its semi-major axis a and semi-minor axis b, taken from a
''' built-in template or given directly. From these it derives the flattening, the eccentricity
''' terms and the two principal radii of curvature. getN and getM each recompute the squared first
''' eccentricity from a and b, and take the latitude fi in radians because it goes through Math.Sin.
''' </summary>
Public Class Ellipsoid
    Private _a As Double
    Private _b As Double
    Public Sub New(ByVal i As Template)
        ' A value outside the listed templates leaves both axes at 0.
        Select Case i
            Case Template.GRS80
                _a = 6378137 : _b = 6356752.3141
            Case Template.WGS84
                _a = 6378137 : _b = 6356752.3142
            Case Template.Hayford
                _a = 6378388 : _b = 6356911.9461
            Case Template.Bessel
                _a = 6377397.155 : _b = 6356078.963
            Case Template.Clarke1866
                _a = 6378206.4 : _b = 6356583.8022
        End Select
    End Sub
    Public Enum Template
        Bessel
        Hayford
        WGS84
        GRS80
        Clarke1866
    End Enum
    Public Sub New(ByVal a As Double, ByVal b As Double)
        _a = a : _b = b
    End Sub

    ''' <summary>
    ''' Prime vertical radius N = a / sqrt(1 - e² sin² fi). At fi = 0 the root is 1, so N equals a,
    ''' for example 6378137 for GRS80.
    ''' </summary>
    Public Function getN(ByVal fi As Double) As Double
        'auxiliary variable
        Dim e1st As Double
        'a^2-b^2 /a^2 = e1st^2
        e1st = (_a ^ 2 - _b ^ 2) / _a ^ 2
        Dim wPrime As Double
        'w
        wPrime = Math.Sqrt(1 - e1st * Math.Pow(Math.Sin(fi), 2))
        'N= a / wPrime
        Return _a / wPrime
    End Function
    ''' <summary>
    ''' Meridian radius M = a(1 - e²) / W³. At the equator W = 1, so M = a(1 - e²), which is smaller
    ''' than N there.
    ''' </summary>
    Public Function getM(ByVal fi As Double) As Double
        'auxiliary variable
        Dim e1st As Double
        'a^2-b^2 /a^2 = e1st^2
        e1st = (_a ^ 2 - _b ^ 2) / _a ^ 2
        Dim wPrime As Double
        'w
        wPrime = Math.Sqrt(1 - e1st * Math.Pow(Math.Sin(fi), 2))
        'M= a(1-e^2) / w^3
        Return _a * (1 - e1st) / wPrime ^ 3
    End Function
    Public ReadOnly Property a As Double
        Get
            Return _a
        End Get
    End Property
    Public ReadOnly Property b As Double
        Get
            Return _b
        End Get
    End Property
    Public ReadOnly Property f As Double
        'f=a-b /a
        Get
            Return (_a - _b) / _a
        End Get
    End Property
    ''' <summary>
    ''' Despite the names, e1st and e2nd return the squares of the first and second eccentricity,
    ''' not the eccentricities themselves.
    ''' </summary>
    Public ReadOnly Property e1st As Double
        Get
            'a^2-b^2 /a^2 = e1st^2
            Return (_a ^ 2 - _b ^ 2) / _a ^ 2
        End Get
    End Property
    Public ReadOnly Property e2nd As Double
        Get
            'a^2-b^2 /b^2 = e2nd^2
            Return (_a ^ 2 - _b ^ 2) / _b ^ 2
        End Get
    End Property

End Class
