' Models a height difference between two stations as an observation on the third unknown of each
' station's block. The value is either a direct levelled one or derived from a slope distance and
' zenith angle. Both constructors store the observed value and a standard deviation scaled by 100.
' ContributeToNormalEquations adds the +P/-P weight pattern and a misclosure corrected for the
' geoid height difference. After the solve, ComputeMyStatistics derives the adjusted variance and
' residual from the two height unknowns.
Namespace Adjustment
Public Class HeightDifference
    Inherits TerrestrialObservation

#Region "Constructors"
    Sub New(ByVal atKey As Int32, ByVal targetKey As Int32, ByVal obsValue As Double, ByVal obsStd As Double)
        ' The standard deviation is scaled by 100 to match the misclosure, which is also
        ' multiplied by 100.
        MyBase.New(atKey, targetKey, obsValue, obsStd * 100.0)
        _type = Observation.Type.Levelling
    End Sub

    Sub New(ByVal atKey As Int32, ByVal targetKey As Int32, ByVal slopeValue As Double, ByVal slopeStd As Double, _
            ByVal zenithValue As Double, ByVal zenithStd As Double, ByVal ih As Double, ByVal th As Double)
        ' The base receives zeros, and the derived value and standard deviation are set below.
        MyBase.New(atKey, targetKey, 0, 0)
        _type = Observation.Type.TrigonometricLevelling
        'Local trigonometric levelling
        Dim gonToRad As Double = 0.015707963267948967
        Dim zmuthRad As Double = zenithValue * gonToRad
        ' Vertical part of the slope distance plus instrument height minus target height. For
        ' example, a zenith of 100 gon gives Cos ≈ 0, so the value is about ih - th.
        _obsValue = slopeValue * Math.Cos(zmuthRad) + ih - th
        ' Propagates both errors in quadrature: the distance error times cos z, and the angle
        ' error converted to radians times slope times sin z.
        _obsStd = Math.Sqrt(Math.Pow(slopeStd * Math.Cos(zmuthRad), 2) + Math.Pow(gonToRad * zenithStd * slopeValue * Math.Sin(zmuthRad), 2)) * 100.0
    End Sub
#End Region

#Region "Observation From Coords"
    Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Dimension) As Double

        'Data relevant to this observation
        Dim at As Station = data.Stations(_conn(0))
        Dim target As Station = data.Stations(_conn(1))

        'Simple difference in the projected system
        Dim vertDisplacement As Double
        Dim geoidHeightDifference As Double

        vertDisplacement = target.Coordinates(2) - at.Coordinates(2)
        geoidHeightDifference = target.GeoidHeight - at.GeoidHeight

        ' Coordinate index 2 holds the height, so this is the height difference minus the geoid
        ' height difference.
        Return vertDisplacement - geoidHeightDifference
    End Function
#End Region

#Region "Contribute to NQ"
    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)
        'Networks geoms
        Dim at As Station = data.Stations(_conn(0))
        Dim target As Station = data.Stations(_conn(1))
        ' Index of the height unknown in a 3-unknown block. For example, NormalEquationIndex 0
        ' gives 2 and NormalEquationIndex 4 gives 14.
        Dim ati As Int32 = 3 * (at.NormalEquationIndex + 1) - 1
        Dim targeti As Int32 = 3 * (target.NormalEquationIndex + 1) - 1

        'Denoting the Obs as L=obs, Xa=at, Xb=target
        '[P -P] [Xa] = [ P(L-Xa+Xb) ]
        '[-P  P] [Xb] = [ P(L-Xa+Xb) ]
        'Weight
        Dim p As Double = 1 / (_obsStd ^ 2)
        NQ.Nxx.Element(ati, ati) += p
        NQ.Nxx.Element(targeti, targeti) += p
        NQ.Nxx.Element(ati, targeti) -= p
        NQ.Nxx.Element(targeti, ati) -= p

        'ξΗ - ξh
        Dim geoidHeightDifference As Double = target.GeoidHeight - at.GeoidHeight

        'Zb - Za
        Dim vertDisplacement As Double = target.Coordinates(2) - at.Coordinates(2)

        ' Misclosure times 100. For example, obs 1.50, a geoid difference of 0.02 and a coordinate
        ' difference of 1.51 give (1.50+0.02-1.51)*100 = 1.
        Dim res As Double = (_obsValue + geoidHeightDifference - vertDisplacement) * 100
        _resValue = res
        ' Opposite signs because the observation depends on the target height with +1 and on the
        ' from-station height with -1.
        NQ.uxx.Element(ati) -= p * res
        NQ.uxx.Element(targeti) += p * res
    End Sub
#End Region

#Region "Compute Statistics"
    ''' <summary>
    ''' Reads the solved system: the variance of a difference is Qaa + Qbb - 2Qab, and the
    ''' correction to the height difference is the target's correction minus the from station's.
    ''' </summary>
    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)

        'Get relevant station info
        Dim at As Station = data.Stations(_conn(0))
        Dim target As Station = data.Stations(_conn(1))
        Dim ati As Int32 = 3 * (at.NormalEquationIndex + 1) - 1
        Dim targeti As Int32 = 3 * (target.NormalEquationIndex + 1) - 1

        'Adjusted variance
        _adjVariance = NQ.Nxx.Element(ati, ati) + NQ.Nxx.Element(targeti, targeti) - 2 * NQ.Nxx.Element(ati, targeti)

        ' Turns the stored misclosure into the residual by removing the solved change of the
        ' height difference.
        _resValue -= (NQ.uxx.Element(targeti) - NQ.uxx.Element(ati))
        HelperComputeLeastSquares(data)

    End Sub
#End Region


End Class
End Namespace
