Imports MatLibO
Imports NetistFull.GeodeticFunctions

Namespace Adjustment
''' <summary>
''' Slope distance between instrument and target heights. Only Geodetic3D uses it: other dimensions
''' are skipped in the normal equations and throw in ObservationFromCoordinates.
''' </summary>
Public Class SlopeDistance
    Inherits TerrestrialObservation

    Private _ih As Double 'instrument height
    Private _th As Double 'target height
    Private _reduction As Double 'reduction due to device height

    Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer, ByVal value As Double, ByVal std As Double,
                   ByVal ih As Double, ByVal th As Double)
        ' The value is kept in metres. Only the standard deviation is converted to cm.
        MyBase.New(atKey, targetKey, value, std * 100)
        Me._ih = ih
        Me._th = th
        _type = Observation.Type.SlopeDistance

    End Sub


    ''' <summary>
    ''' Unit-vector coefficients including a height part. The target side uses the reverse vertical
    ''' angle and azimuth.
    ''' </summary>
    Private Function GeodeticLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(5) As Double
        Dim coord(), coord2() As Double
        coord = data.Stations(_conn(0)).Coordinates 'coordinates of A
        coord2 = data.Stations(_conn(1)).Coordinates 'coordinates of B
        Dim Vij As Double 'vertical angle
        Dim Aij As Double 'azimuth
        Vij = VerticalAngleEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        Aij = AzimuthEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        'with respect to CK (Coordinate - Geodetic A)
        Coeff(0) = (-Math.Cos(Vij)) * (Math.Cos(Aij))
        'with respect to CL (Coordinate - Geodetic A)
        Coeff(1) = (-Math.Cos(Vij)) * (Math.Sin(Aij))
        'with respect to Vi (Height - Geodetic A)
        Coeff(2) = (-Math.Sin(Vij))
        'with respect to CK (Coordinate - Geodetic B)
        Vij = VerticalAngleEquationInLocalGeodetic(coord2, coord, data.Ellipsoid)
        Aij = AzimuthEquationInLocalGeodetic(coord2, coord, data.Ellipsoid)
        Coeff(3) = (-Math.Cos(Vij)) * (Math.Cos(Aij))
        'with respect to CL (Coordinate - Geodetic B)
        Coeff(4) = (-Math.Cos(Vij)) * (Math.Sin(Aij))
        'with respect to Vj (Height - Geodetic B)
        Coeff(5) = (-Math.Sin(Vij))
        '***********************************************************
        If onlyCoeffs Then Return Coeff
        Dim Sd As Double = DistanceEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        ' Compute Slope
        Dim tempSd As Double = _obsValue + MarkToMarkReductionFotiou(coord(2), coord2(2)) - Sd

        _resValue = tempSd * 100 'in cm
        Return Coeff
    End Function

    ''' <summary>
    ''' It is called "As built" reduction, and it is made in the same coordinate system
    ''' with the measurement (cartesian or geodetic).
    ''' </summary>
    Private Function MarkToMarkReductionVincenty(ByVal Hi As Double, ByVal Hj As Double) As Double
        Dim dH As Double = Hj - Hi
        Dim dHDevice As Double = _th - _ih
        Dim H As Double = (_th + _ih) / 2
        Const a As Double = 6371000
        Dim temp As Double = (_obsValue ^ 2) - 2 * dHDevice * dH - (dHDevice ^ 2)
        temp = Math.Sqrt(temp) - H * Me._obsValue / a
        Me._reduction = temp - Me._obsValue
        Return Me._reduction
    End Function

    ''' <summary>
    ''' In a nutshell:
    ''' a. All heights are ellipsoidal.
    ''' b. A circle passes through lengths measured at hi and hj(=hi+dH)
    ''' and has a common tangent to the ellipsoid at A.
    ''' </summary>
    Private Function MarkToMarkReductionFotiou(ByVal hi As Double, ByVal hj As Double) As Double
        'Initialization
        Const a As Double = 6371000
        ' dH is the height difference between the instrument and target points. 6371000 m is a
        ' mean Earth radius, and 1+ki+kj+ki·kj equals (1+ki)(1+kj).
        Dim dH As Double = hj + Me._th - hi - Me._ih
        Dim ki As Double = (hi + Me._ih) / a
        Dim kj As Double = (hj + Me._th) / a
        Dim temp As Double = ((_obsValue ^ 2) - (dH ^ 2)) / (1 + ki + kj + kj * ki)
        'temp cannot be negative
        If temp <= 0 Then
            Me._reduction = 0
            Return Me._reduction
        End If
        'Compute reduction
        dH = hj - hi 'update to assume that heights are ON MARK.
        ki = hi / a
        kj = hj / a
        temp = Math.Sqrt(temp * (1 + ki + kj + kj * ki) + dH ^ 2)
        Me._reduction = temp - Me._obsValue
        Return Me._reduction
    End Function

    Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Adjustment.Dimension) As Double
        If dimension <> Adjustment.Dimension.Geodetic3D Then Throw New Exception
        Dim xT() = data.Stations(_conn(0)).Coordinates
        Dim xAT() = data.Stations(_conn(1)).Coordinates
        Return DistanceEquationInLocalGeodetic(xT, xAT, data.Ellipsoid)
    End Function

    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Adjustment.Dimension)
        If dimensions <> Adjustment.Dimension.Geodetic3D Then Exit Sub
        Dim coeff() As Double = GeodeticLinearization(data)
        Dim vecs() = GetCoefficientsAsVectors(coeff, dimensions)
        HelperAtAndTargetToNormalEquations(_resValue, vecs(0), vecs(1), NQ, data, dimensions)
    End Sub

    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Adjustment.Dimension)
        If dimensions <> Adjustment.Dimension.Geodetic3D Then Exit Sub
        Dim coeff() As Double = GeodeticLinearization(data, True)
        Dim vecs = MyBase.GetCoefficientsAsVectors(coeff, dimensions)
        HelperObservationStatistics(vecs(0), vecs(1), NQ, data, dimensions)
        MyBase.HelperComputeLeastSquares(data)
    End Sub


    ''' <summary>
    ''' Adds the mark-to-mark reduction from the last full GeodeticLinearization.
    ''' </summary>
    Public Overrides ReadOnly Property AdjustedValue As Double
        Get
            Return MyBase.AdjustedValue + Me._reduction
        End Get
    End Property
End Class
End Namespace
