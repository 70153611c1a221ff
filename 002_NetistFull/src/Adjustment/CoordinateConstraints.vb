Imports System.Data
Imports System.Linq.Enumerable
Imports NetistFull.Adjustment.NetworkConstraints
Imports MatLibO
Namespace Adjustment
''' <summary>
''' A structure storing information on constraints on coordinates.
''' </summary>
Public Structure CoordinateFix
    Dim StationIndex As Integer
    Dim CoordType As CoordinateObservation.Component
    Sub New(stIndex As Integer, ct As CoordinateObservation.Component)
        StationIndex = stIndex
        CoordType = ct
    End Sub
    Default ReadOnly Property AtStation(data As Data) As Station
        Get
            Return data.Stations(StationIndex)
        End Get
    End Property

End Structure

''' <summary>
''' A network Constraint based on the coordinates of stations. Implements the NetworkConstraints MustInherit Class.
''' </summary>
Public Class CoordinateConstraints
    Inherits NetworkConstraints

    Private _fixedCoords As Generic.List(Of CoordinateFix)
    Private _weightedCoords As Generic.List(Of CoordinateObservation)

    ''' <summary>
    ''' A list of all applied weighted coordinates. These also appear as observations.
    ''' </summary>
    Public ReadOnly Property WeightedCoordinates As Generic.List(Of CoordinateObservation)
        Get
            ' The live list is returned, so changes by callers alter the constraints.
            Return _weightedCoords
        End Get
    End Property

    ''' <summary>
    ''' A list of all applied fixed coordinates.
    ''' </summary>
    Public ReadOnly Property FixedCoordinates As Generic.List(Of CoordinateFix)
        Get
            ' The live list is returned, so changes by callers alter the constraints.
            Return _fixedCoords
        End Get
    End Property

    ''' <summary>
    ''' An instance of a CoordinateConstraints object.
    ''' </summary>
    Sub New()
        _fixedCoords = New Generic.List(Of CoordinateFix)
        _weightedCoords = New Generic.List(Of CoordinateObservation)
    End Sub

    ''' <summary>
    ''' Adds a new fixed coordinate to the list.
    ''' </summary>
    ''' <param name="stationId">Station index.</param>
    ''' <param name="coordType">Coordinate type.</param>
    Public Sub AddFixedConstraint(stationId As Integer, coordType As CoordinateObservation.Component)
        _fixedCoords.Add(New CoordinateFix(stationId, coordType))
    End Sub

    ''' <summary>
    ''' Adds a new weighted coordinate to the list. This also adds an extra observation to the dataset.
    ''' </summary>
    ''' <param name="stationId">Station index.</param>
    ''' <param name="coordType">Coordinate type.</param>
    ''' <param name="proc">Adjustment process to which the contraints are applied.</param>
    Public Sub AddWeightedConstraint(stationId As Integer, coordType As CoordinateObservation.Component, proc As AdjustmentProcess)
        Dim data As Data = proc.ProcessData
        Dim isfixed As Boolean = proc.ProcessData.Stations(stationId).StationState = Station.State.ControlWithAprioriSd

        Dim newC As New CoordinateObservation(stationId, coordType, data, Not isfixed)
        ' This observation is the same instance as newC, which is the one kept in
        ' _weightedCoords.
        data.Observations.Add(newC)
        _weightedCoords.Add(newC)
    End Sub

    ''' <summary>
    ''' Applies the constraints to the normal equations.
    ''' </summary>
    ''' <param name="nqs"> Normal equations structure.</param>
    ''' <param name="data"> Dataset.</param>
    ''' <param name="dimensions"> Dimension type.</param>
    Public Overrides Sub ApplyConstraintsToNormalEquations(nqs As NormalEquations, data As Data, dimensions As Dimension)
        For Each coord As CoordinateFix In _fixedCoords
            ' A temporary observation is rebuilt on every call and is never added to
            ' data.Observations.
            Dim tempCoordinateObservation As New CoordinateObservation(coord.StationIndex, coord.CoordType, data, True)

            tempCoordinateObservation.ContributeToNormalEquations(nqs, data, dimensions)
        Next
    End Sub

    ''' <summary>
    ''' Post-estimation step to determine datum noise from estimated parameters and response surface.
    ''' </summary>
    ''' <param name="nqs">Network response surface.</param>
    ''' <param name="data">Dataset.</param>
    ''' <param name="dimension">Dimension type.</param>
    ''' <param name="scaler"> Accuracy scaler.</param>
    Public Overrides Sub StoreAdjustedDatumNoise(nqs As NormalEquations, data As Data, dimension As Dimension, scaler As Double)
        Dim nDim As Integer

        If dimension = Dimension.Geodetic3D Then
            nDim = 3
        ElseIf dimension = Dimension.Geodetic2D Or dimension = Dimension.Projected2D Then
            nDim = 2
        Else
            ' Any other dimension throws before any station is processed.
            Throw New Exception("Levelling not yet done")
        End If


        For Each stat As Station In data.Stations.Values
            ' This is the first row of the station's block. For example, with nDim 3 and index 4,
            ' the rows are 12 to 14.
            Dim parmIndex As Integer = nDim * stat.NormalEquationIndex
            Dim sigma(nDim - 1) As Double

            For Each coordinateObs In _weightedCoords
                ' The weight here is 1 / (ObservedSd * 100)^2. For example, an sd of 0.01 gives 1
                ' and an sd of 0.02 gives 0.25.
                Dim sigmaSq As Double = 1 / (coordinateObs.ObservedSd * 100) ^ 2
                ' This is the column of the weighted component. For example, with nDim 2,
                ' NormalEquationIndex 3 and coordinate index 1, it gives 7.
                Dim neIndex As Integer = nDim * coordinateObs.AtStation(data).NormalEquationIndex + coordinateObs.GetCoordinateIndex

                For i As Integer = 0 To nDim - 1
                    ' Each weighted coordinate adds its squared Nxx coupling to this station,
                    ' times its weight. With no weighted coordinates, every sigma stays 0 and
                    ' zeros are stored.
                    sigma(i) += (nqs.Nxx(parmIndex + i, neIndex) ^ 2) * sigmaSq
                Next
            Next
            For i As Integer = 0 To nDim - 1
                ' The scaler multiplies the variance before the root, so the sd scales by its
                ' square root.
                sigma(i) = Math.Sqrt(sigma(i) * scaler)
            Next

            stat.StoreDatumNoiseSd(sigma)
        Next
    End Sub

    ''' <summary>
    ''' Sets the minimum number of constraints for a given dataset and dimension type.
    ''' </summary>
    ''' <param name="data">Dataset.</param>
    ''' <param name="dimension">Dimension type.</param>
    Public Overrides Sub GetMinimumConstraints(data As Data, dimension As Dimension)

        Dim def As HashSet(Of RankDeficiency) = NetworkRankDeficiency(data, dimension)

        ' The user's constraints are dropped before the minimum set is built. Observations already
        ' added to data.Observations are not removed by this.
        _fixedCoords.Clear()
        _weightedCoords.Clear()

        ' With fewer than three stations nothing is added, so both lists stay empty.
        If data.Stations.Count >= 3 Then
            ' These are the first three keys in enumeration order, not necessarily 0, 1 and 2.
            Dim station1 As Integer = data.Stations.Keys(0)
            Dim station2 As Integer = data.Stations.Keys(1)
            Dim station3 As Integer = data.Stations.Keys(2)

            ' Each deficiency present is removed by fixing one coordinate. Translations use
            ' station1, UpRotation, Scale and EastRotation use station2, and NorthRotation uses a
            ' height at station3.
            If def.Contains(RankDeficiency.NorthTranslation) Then
                AddFixedConstraint(station1, CoordinateObservation.Component.Northing)
            End If

            If def.Contains(RankDeficiency.EastTranslation) Then
                AddFixedConstraint(station1, CoordinateObservation.Component.Easting)
            End If

            If def.Contains(RankDeficiency.UpTranslation) Then
                AddFixedConstraint(station1, CoordinateObservation.Component.Height)
            End If

            If def.Contains(RankDeficiency.UpRotation) Then
                AddFixedConstraint(station2, CoordinateObservation.Component.Northing)
            End If

            If def.Contains(RankDeficiency.Scale) Then    ' Scale
                AddFixedConstraint(station2, CoordinateObservation.Component.Easting)
            End If

            If def.Contains(RankDeficiency.EastRotation) Then
                AddFixedConstraint(station2, CoordinateObservation.Component.Height)
            End If

            If def.Contains(RankDeficiency.NorthRotation) Then
                AddFixedConstraint(station3, CoordinateObservation.Component.Height)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks whether the applied constraints are minimal for a given dataset and dimension type.
    ''' </summary>
    ''' <value>True or False - Whether constraints are minimum.</value>
    Public Default Overrides ReadOnly Property IsMinimum(data As Data, dimension As Dimension) As Boolean
        Get
            Dim nzCoordinates As CoordinateObservation.Component() = {CoordinateObservation.Component.Easting, CoordinateObservation.Component.Northing, CoordinateObservation.Component.Latitude, CoordinateObservation.Component.Longitude}
            ' Easting, Northing, Latitude and Longitude all count as horizontal, and fixed and
            ' weighted entries are pooled. Only counts are compared, not stations, so a repeated
            ' entry counts twice.
            Dim total As Integer = _fixedCoords.Where(Function(x) nzCoordinates.Contains(x.CoordType)).Count + _
                _weightedCoords.Where(Function(x) nzCoordinates.Contains(x.CoordType)).Count
            Dim totalh As Integer = _fixedCoords.Where(Function(x) x.CoordType = CoordinateObservation.Component.Height).Count + _
                _weightedCoords.Where(Function(x) x.CoordType = CoordinateObservation.Component.Height).Count
            Dim def As HashSet(Of RankDeficiency) = NetworkRankDeficiency(data, dimension)
            Dim deficiency As Integer = 0
            Dim deficiencyH As Integer = 0
            If def.Contains(RankDeficiency.NorthTranslation) Then
                deficiency += 1
            End If
            If def.Contains(RankDeficiency.EastTranslation) Then
                deficiency += 1
            End If
            If def.Contains(RankDeficiency.Scale) Then
                deficiency += 1
            End If
            If def.Contains(RankDeficiency.UpRotation) Then
                deficiency += 1
            End If
            If def.Contains(RankDeficiency.UpTranslation) Then
                deficiencyH += 1
            End If
            If def.Contains(RankDeficiency.EastRotation) Then
                deficiencyH += 1
            End If
            If def.Contains(RankDeficiency.NorthRotation) Then
                deficiencyH += 1
            End If


            Dim temp As Boolean
            ' Both counts must match exactly, so extra constraints also return False. For example,
            ' three horizontal fixes and no heights against a deficiency of N/E translation plus
            ' UpRotation give True.
            If total = deficiency And totalh = deficiencyH Then
                temp = True
            Else
                temp = False
            End If
            Return temp
        End Get
    End Property


    ''' <summary>
    ''' The total number of applied fixed and weighted coordinates.
    ''' </summary>
    Public Overrides ReadOnly Property Count As Integer
        Get
            Return _fixedCoords.Count + _weightedCoords.Count
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether there are any weighted coordinates in the list.
    ''' </summary>
    ''' <value>"True" if there are any weighted coordinates, otherwise "False".</value>
    Public Overrides ReadOnly Property HasDatumNoise As Boolean
        Get
            ' Only weighted coordinates make datum noise. Fixed ones do not count.
            Return _weightedCoords.Count > 0
        End Get
    End Property


End Class
End Namespace
