' Runs an iterative least-squares network adjustment. Data gathers stations, observations,
' constraints, options and the nuisance direction-set and GPS parameters. AdjustmentProcess drives
' the solve, and NormalEquations holds the coordinate normal matrix with separate blocks for the
' nuisance unknowns. PrepareNuissanceParameters must run before NormalEquations is built, because
' the block sizes are fixed at construction. Each iteration zeroes the matrices, lets every
' observation and the constraint set contribute, reduces out the nuisance unknowns,
' Cholesky-solves for corrections and pushes them back into stations, direction sets and GPS
' parameters. Afterwards the factor is inverted and the same blocks are reused for variances,
' ellipses and variance component estimation.
Imports MatLibO

Namespace Adjustment

Public Class Data

    Private _Ellipsoid As Ellipsoid

    Property Ellipsoid() As Ellipsoid
        Get
            Ellipsoid = _Ellipsoid
        End Get
        Set(value As Ellipsoid)
            _Ellipsoid = value
        End Set
    End Property

    Private _ProjectionFormula As ProjectionFormulas.ProjectionFormula

    Public Property ProjectionFormula() As ProjectionFormulas.ProjectionFormula
        Get
            ProjectionFormula = _ProjectionFormula
        End Get
        Set(value As ProjectionFormulas.ProjectionFormula)
            _ProjectionFormula = value
        End Set
    End Property

    Private _Stations As Dictionary(Of Integer, Station)

    Public Property Stations() As Dictionary(Of Integer, Station)
        Get
            Stations = _Stations
        End Get
        Set(value As Dictionary(Of Integer, Station))
            _Stations = value
        End Set
    End Property

    Private _Observations As ObservationsCollection

    Public Property Observations() As ObservationsCollection
        Get
            Observations = _Observations
        End Get
        Set(value As ObservationsCollection)
            _Observations = value
        End Set
    End Property

    Private _Constraints As NetworkConstraints

    Public Property Constraints() As NetworkConstraints
        Get
            Constraints = _Constraints
        End Get
        Set(value As NetworkConstraints)
            _Constraints = value
        End Set
    End Property

    Private _opts As NetistOptions

    Public ReadOnly Property Options() As NetistOptions
        Get
            Options = _opts
        End Get
    End Property

    ''' <summary>
    ''' Starts empty. Its count sizes the direction-set block of NormalEquations and adds one
    ''' unknown per set in CheckIfAdjustable.
    ''' </summary>
    Private dirSets As List(Of DirectionSet)

    Public ReadOnly Property NuissanceDirectionSets() As List(Of DirectionSet)
        Get
            NuissanceDirectionSets = dirSets
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing unless PrepareNuissanceParameters creates it. NormalEquations and
    ''' CheckIfAdjustable test for Nothing to decide whether the four GPS unknowns exist.
    ''' </summary>
    Private gpsPars As GPSParameters

    Public ReadOnly Property NuissanceGPSParameters() As GPSParameters
        Get
            NuissanceGPSParameters = gpsPars
        End Get
    End Property

    Private _Deflections As Dictionary(Of Integer, Double())

    Public Property Deflections() As Dictionary(Of Integer, Double())
        Get
            Deflections = _Deflections
        End Get
        Set(value As Dictionary(Of Integer, Double()))
            _Deflections = value
        End Set
    End Property

    Private _RelativeEllipses As List(Of RelativeEllipse)

    Public Property RelativeEllipses() As List(Of RelativeEllipse)
        Get
            RelativeEllipses = _RelativeEllipses
        End Get
        Set(value As List(Of RelativeEllipse))
            _RelativeEllipses = value
        End Set
    End Property


    ''' <summary>
    ''' The projection formula is built from the ellipsoid created just before it, so that order
    ''' matters. Constraints is left Nothing and must be assigned before CheckIfAdjustable or an
    ''' adjustment uses it.
    ''' </summary>
    Public Sub New(options As NetistOptions)

        _opts = options

        Ellipsoid = _opts.UsedEllipsoid.CreateEllipsoidObject
        ProjectionFormula = _opts.UsedProjection.GetProjectionFormula(Ellipsoid)
        Stations = New Dictionary(Of Integer, Station)
        Observations = New ObservationsCollection
        Deflections = New Dictionary(Of Integer, Double())
        dirSets = New List(Of DirectionSet)
        RelativeEllipses = New List(Of RelativeEllipse)

    End Sub

    ''' <summary>
    ''' Must run before a NormalEquations is built for this data. Each Direction is connected to a
    ''' direction set through this Data object. GPS parameters are created only for 3D with at least
    ''' one baseline and SolveGpsParameters switched on.
    ''' </summary>
    Public Sub PrepareNuissanceParameters(ByVal dimension As Dimension)

        If Observations.ContainsOfType(Observation.Type.Direction) Then

            For Each dir As Direction In Observations.OfType(Of Direction)
                dir.ConnectComputeDirectionSet(Me, dimension)
            Next

        End If

        If dimension = Dimension.Geodetic3D Then

            If Observations.ContainsOfType(Observation.Type.GpsBaseline) Then

                If _opts.AdjustmentOptions.SolveGpsParameters Then
                    gpsPars = New GPSParameters(Stations)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Checks if the adjustment can take place
    ''' </summary>
    ''' <param name="dimension">The adjustment dimension</param>
    ''' <returns>True if the adjustment can take place</returns>
    ''' <remarks></remarks>
    Public Function CheckIfAdjustable(dimension As Dimension) As Boolean

        ' Fewer than three stations is rejected whatever the observation count.
        If Me.Stations.Count < 3 Then
            MsgBox("Not enough stations for the adjustment..", MsgBoxStyle.Exclamation, "Adjustment")
            Return False
        End If

        Dim gs = Me.Observations.ContainedTypes

        ' Coordinate observations add no equations, each GPS baseline adds three, and every other
        ' type adds one per observation; constraint equations are added on top. Example: 10
        ' distances, 2 baselines and 3 constraints give 10 + 6 + 3 = 19.
        Dim n_observations As Integer = gs.Sum(
            Function(x)
                If x.Key = Observation.Type.CoordinateObservation Then
                    Return 0
                ElseIf x.Key = Observation.Type.GpsBaseline Then
                    Return 3 * x.Value.ObsCount
                Else
                    Return x.Value.ObsCount
                End If
            End Function) + Me.Constraints.Count

        Dim n_parameters As Integer

        If dimension = Dimension.Geodetic3D Then
            ' Example: 5 stations in 3D with GPS parameters and 2 direction sets give 15 + 4 + 2 =
            ' 21 unknowns.
            n_parameters = 3 * Me.Stations.Count + If(Me.NuissanceGPSParameters IsNot Nothing, 4, 0) + Me.NuissanceDirectionSets.Count
        ElseIf dimension = Dimension.Geodetic2D Or dimension = Dimension.Projected2D Then
            n_parameters = 2 * Me.Stations.Count + Me.NuissanceDirectionSets.Count
        Else
            n_parameters = Me.Stations.Count
        End If

        ' Zero redundancy still passes; only a negative difference fails.
        If n_observations - n_parameters < 0 Then
            MsgBox("Not enough observations for the adjustment..", MsgBoxStyle.Exclamation, "Adjustment")
            Return False
        End If

        Return True

    End Function


End Class


''' <summary>
''' Owns one adjustment run over data read for a single dimension. It exposes iteration count,
''' elapsed time, abort state and the statistic tester once a run has finished.
''' </summary>
Public Class AdjustmentProcess


    Private _prj As GeoProject
    Private _data As Data
    Private _dim As Dimension
    Private _adjType As INetistProject.AdjustmentType
    Private _nqs As NormalEquations
    Private _abort As Boolean
    Private _elapsedTime As Double
    Private _iterations As Integer
    Private _sTest As StatisticTests

    ''' <summary>
    ''' Zero-based index of the last VCE cycle that ran.
    ''' </summary>
    Private VceIter As Integer

    Public Sub New(project As GeoProject, dimension As Dimension)

        _dim = dimension
        _prj = project
        ' Nuisance parameters are prepared before NormalEquations is constructed, because that
        ' constructor sizes its direction-set and GPS blocks from them.
        _data = _prj.DataBaseEditor.AdjustmentReader.GetDataForAdjustment(_dim)
        _data.PrepareNuissanceParameters(_dim)
        _nqs = New NormalEquations(_data, _dim)

    End Sub

    ''' <summary>
    ''' On a solve failure it sets _abort and returns before any statistics are computed. If the a
    ''' posteriori variance comes out NaN or infinite, it also aborts, but only after the statistics
    ''' have been written.
    ''' </summary>
    Private Sub Main()


        Dim opts As AdjustmentOptions = _data.Options.AdjustmentOptions

        _data.Observations.ApplyAprioriVariances()
        _iterations = 0

        Dim converged As Boolean

        ' Because of <=, up to MaxIterations + 1 solves run. If none converges, the loop simply
        ' ends and the variances come from the last solve.
        While _iterations <= opts.MaxIterations

            ' The first pass relies on the matrices already being zero. Callers that run Main
            ' again must reset them first, as BeginVCE does.
            If _iterations <> 0 Then _nqs.ResetToZero()

            For Each obs As Observation In _data.Observations
                obs.ContributeToNormalEquations(_nqs, _data, _dim)
            Next

            ' Constraints are added after all observations, so they act on the fully assembled
            ' system.
            _data.Constraints.ApplyConstraintsToNormalEquations(_nqs, _data, _dim)

            'Solve normal equations and check for inverse errors
            If _nqs.SolveIteration = True Then
                converged = _nqs.CoordsConverged(opts.IterationCriterion)
            Else
                _abort = True
                Exit Sub
            End If

            _iterations += 1

            If converged Then Exit While

        End While

        ' Must follow a successful SolveIteration, since it reuses the Cholesky factor kept from
        ' that solve.
        _nqs.ComputeVarianceMatrices()

        For Each obs As Observation In _data.Observations
            obs.ComputeMyStatistics(_nqs, _data, _dim)
        Next


        Dim gstats = _data.Observations.Stats

        If Double.IsNaN(gstats.AposterioriVariance) Or Double.IsInfinity(gstats.AposterioriVariance) Then
            MsgBox("Cannot solve system of Normal Equations..", MsgBoxStyle.Exclamation, "Adjustment")
            _abort = True
        End If


    End Sub

    ''' <summary>
    ''' The constraint dialog and the adjustability check run before timing starts. Either can abort
    ''' the run without touching the normal equations.
    ''' </summary>
    Public Sub BeginProcess(adjType As INetistProject.AdjustmentType)

        _adjType = adjType

        If GetConstraints() = False Then
            _abort = True
            Exit Sub
        End If

        If _data.CheckIfAdjustable(_dim) = False Then
            _abort = True
            Exit Sub
        End If

        Dim sw As New System.Diagnostics.Stopwatch
        sw.Start()

        Main()

        If _abort Then
            sw.Stop()
            Return
        End If

        Dim APV As Double = 1.0 'Aposteriori variance
        Dim EM As Double = 1.0  'Ellipse multiplyer

        Dim opts As AdjustmentOptions = _data.Options.AdjustmentOptions
        Dim gstats As ObservationsCollection.GroupStats = _data.Observations.Stats

        ' With UseAposteriori off, both scalers use a unit variance factor of 1.
        If opts.UseAposteriori Then
            APV = _data.Observations.Stats.AposterioriVariance
        End If

        _sTest = New StatisticTests(CInt(gstats.Redundancy), opts.FTestAlpha, opts.TTestAlpha)

        ' The confidence scaler from the test object is multiplied by the variance factor, and
        ' every absolute and relative ellipse uses the result.
        EM = _sTest.GetEllipseScaler(CInt(gstats.Redundancy), opts.EllipseConfidence) * APV

        opts = Nothing

        ' Each unordered station pair gets one relative ellipse. Example: 4 stations give 3 + 2 +
        ' 1 = 6 entries in RelativeEllipses.
        For current_index As Integer = 0 To _data.Stations.Count - 1
            Dim first_stno As Integer = _data.Stations.Keys(current_index)
            Dim first As Station = _data.Stations.Item(first_stno)

            first.StoreDataNoiseSd(_nqs, _dim, APV)
            first.AbsoluteEllipse(_nqs, _dim, EM)

            For pair_index As Integer = current_index + 1 To _data.Stations.Count - 1
                Dim second_stno As Integer = _data.Stations.Keys(pair_index)
                Dim second As Station = _data.Stations(second_stno)

                _data.RelativeEllipses.Add(New RelativeEllipse(first_stno, second_stno, first.RelativeEllipse(second, _nqs, _dim, EM)))

            Next

        Next

        If _data.Constraints.HasDatumNoise Then
            _data.Constraints.StoreAdjustedDatumNoise(_nqs, _data, _dim, APV)
        End If

        sw.Stop()

        ' The value stored is the stopwatch's milliseconds.
        _elapsedTime = sw.ElapsedMilliseconds

    End Sub

    ''' <summary>
    ''' Begins VCE loop, acquires acts factor and new variances
    ''' </summary>
    ''' <returns>Returns a dictionary of Observation types with new avariances</returns>
    ''' <remarks></remarks>
    Public Function BeginVCE() As Dictionary(Of Observation.Type, Double)

        ' The a priori variance dictionary is filled before the constraints change, so an early
        ' abort returns the starting values. The same GroupStats objects are read and updated in
        ' every cycle.
        Dim gstats As Dictionary(Of Observation.Type, ObservationsCollection.GroupStats) = _data.Observations.ContainedTypes

        Dim vars As New Dictionary(Of Observation.Type, Double)

        'Get current apriori variances
        For Each otype As Observation.Type In gstats.Keys
            vars.Add(otype, gstats.Item(otype).AprioriVariance)
        Next

        'Solve unconstrained
        Dim constraints As New CoordinateConstraints
        ' Any constraints chosen earlier are replaced by the minimum constraints built here.
        constraints.GetMinimumConstraints(_data, _dim)
        _data.Constraints = constraints

        'If solution can't take place abort
        If _data.CheckIfAdjustable(_dim) = False Then
            _abort = True
            Return vars
        End If

        'Begin Loop
        For cycle As Integer = 0 To 15

            Main()

            If IsAborted Then
                Return vars
            End If

            ' The cycle is accepted when the overall variance factor is within 0.1 of one.
            ' Example: 1.07 passes, while 0.88 does not.
            Dim VceAccepted As Boolean = Math.Abs(1.0 - _data.Observations.Stats.AposterioriVariance) < 0.1

            'Get new apriori variances
            For Each otype As Observation.Type In gstats.Keys
                Dim APV As Double = gstats.Item(otype).AposterioriVariance

                ' Groups with near-zero redundancy keep their variance. Otherwise the accumulated
                ' variance is scaled, e.g. 4.0 with a group factor of 1.5 becomes 6.0. The group
                ' factor also becomes the new a priori value.
                If gstats.Item(otype).Redundancy > 0.0001 Then
                    vars.Item(otype) *= APV
                    gstats.Item(otype).AprioriVariance = APV
                End If

                ' Redundancy and least-squares sums are cleared so the next cycle's statistics
                ' start from zero.
                gstats.Item(otype).Redundancy = 0.0
                gstats.Item(otype).LeastSquares = 0.0

            Next

            VceIter = cycle

            ' The variances are still updated in the accepted cycle before the loop exits.
            If VceAccepted Then Exit For

            ' Needed because Main sets _iterations to 0 and therefore skips its own reset on its
            ' first pass.
            _nqs.ResetToZero()

        Next

        Return vars

    End Function

    ''' <summary>
    ''' Builds the normal equations once, with no constraints and no solve, then only reduces out
    ''' the nuisance unknowns. It relies on _nqs still being zero.
    ''' </summary>
    Public Sub BeginOnlyNQs()

        _data.Observations.ApplyAprioriVariances()

        For Each obs As Observation In _data.Observations
            obs.ContributeToNormalEquations(_nqs, _data, _dim)
        Next


        If _nqs.ExtractNuissanceParameters = False Then
            _abort = True
        End If

    End Sub

    ''' <summary>
    ''' Each form receives this process. Only an OK result lets the adjustment proceed.
    ''' </summary>
    Private Function GetConstraints() As Boolean

        Dim result As DialogResult

        If _adjType = INetistProject.AdjustmentType.Normal Then

            Using f As New NormalConstraintsForm(Me, _prj)

                result = f.ShowDialog

            End Using

        ElseIf _adjType = INetistProject.AdjustmentType.Inner Then

            Using f As New InnerConstraintsForm(Me, False)

                result = f.ShowDialog

            End Using

        ElseIf _adjType = INetistProject.AdjustmentType.SemiInner Then

            Using f As New InnerConstraintsForm(Me, True)

                result = f.ShowDialog

            End Using

        End If

        ' For an adjustment type matching no branch, result stays at its default None and the
        ' method returns False.
        If result <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        Return True

    End Function

    Public ReadOnly Property ProcessData() As Data
        Get
            ProcessData = _data
        End Get
    End Property

    Public ReadOnly Property NormalEqs() As NormalEquations
        Get
            NormalEqs = _nqs
        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Dimension = _dim
        End Get
    End Property

    Public ReadOnly Property ElapsedSeconds() As Double
        Get
            ElapsedSeconds = _elapsedTime
        End Get
    End Property

    Public ReadOnly Property Iterations() As Integer
        Get
            ' One less than the number of solves actually run.
            Iterations = _iterations - 1
        End Get
    End Property

    Public ReadOnly Property IsAborted() As Boolean
        Get
            Return _abort
        End Get
    End Property

    Public ReadOnly Property StatisticTester() As StatisticTests
        Get
            StatisticTester = _sTest
        End Get
    End Property

    Public ReadOnly Property VceIterations() As Integer
        Get
            VceIterations = VceIter
        End Get
    End Property

End Class

''' <summary>
''' Base for the datum definition. Subclasses add their equations to the normal system and report
''' how many equations they contribute through Count.
''' </summary>
Public MustInherit Class NetworkConstraints

    Public Enum RankDeficiency
        NorthTranslation
        EastTranslation
        UpTranslation
        NorthRotation
        EastRotation
        UpRotation
        Scale
    End Enum

    Public MustOverride Sub ApplyConstraintsToNormalEquations(nqs As NormalEquations, data As Data, dimensions As Dimension)

    ''' <summary>
    ''' The base version does nothing beyond the check; subclasses with datum noise supply the work.
    ''' </summary>
    Public Overridable Sub StoreAdjustedDatumNoise(nqs As NormalEquations, data As Data, dimension As Dimension, scaler As Double)

        If Not HasDatumNoise Then
            Return
        End If

    End Sub

    Public MustOverride Sub GetMinimumConstraints(data As Data, dimension As Dimension)

    Public MustOverride ReadOnly Property IsMinimum(data As Data, dimension As Dimension) As Boolean

    Public MustOverride ReadOnly Property HasDatumNoise() As Boolean

    ''' <summary>
    ''' Starts from north and east translation, plus up translation in 3D. In 3D with baselines and
    ''' GPS parameters not solved, it returns just those translations. Otherwise rotations and scale
    ''' are added for each missing observation type.
    ''' </summary>
    Public Shared Function NetworkRankDeficiency(data As Data, dimension As Dimension) As HashSet(Of RankDeficiency)

        Dim ncons As New HashSet(Of RankDeficiency) From {RankDeficiency.NorthTranslation, RankDeficiency.EastTranslation}
        If dimension = Dimension.Geodetic3D Then
            ncons.Add(RankDeficiency.UpTranslation)
        End If

        Dim obscol = data.Observations

        If dimension = Dimension.Geodetic3D And obscol.ContainsOfType(Observation.Type.GpsBaseline) Then
            If data.Options.AdjustmentOptions.SolveGpsParameters = False Then
                Return ncons
            End If
        End If

        Dim hasAz As Boolean = obscol.ContainsOfType(Observation.Type.Azimuth)
        Dim hasZen As Boolean = obscol.ContainsOfType(Observation.Type.ZenithAngle) Or obscol.ContainsOfType(Observation.Type.Levelling)
        Dim hasDist As Boolean = obscol.ContainsOfType(Observation.Type.SlopeDistance) Or obscol.ContainsOfType(Observation.Type.HorizontalDistance)

        If dimension = Dimension.Geodetic3D Then
            If Not hasZen Then
                ncons.Add(RankDeficiency.EastRotation)
                ncons.Add(RankDeficiency.NorthRotation)
            End If
        End If

        ' Example: a 2D network of directions only yields north and east translation, up rotation
        ' and scale, four defects in all.
        If hasAz = False Then
            ncons.Add(RankDeficiency.UpRotation)
        End If

        If hasDist = False Then
            ncons.Add(RankDeficiency.Scale)
        End If

        Return ncons

    End Function

    'Gets the total number of constraint equations
    Public MustOverride ReadOnly Property Count() As Integer


End Class

''' <summary>
''' After ComputeVarianceMatrices the same fields hold cofactor values instead of normal-equation
''' values. Callers must therefore know which stage they are reading.
''' </summary>
Public Class NormalEquations

    Public Nxx As Matrix

    Private cholesky As MatLibO.Chol

    Public Nss() As Double
    Public Nxs As Matrix

    Public Ngg As Matrix
    Public Nxg As Matrix

    Public uxx As Vector
    Public uss As Vector
    Public ugg As Vector

    Private data As Data
    Private d As Dimension

    ''' <summary>
    ''' Sizes are passed as last index, matching New Double(dcount), which makes one element per
    ''' direction set. The GPS block is indexed 0 to 3 for one scale and three rotations.
    ''' </summary>
    Public Sub New(data As Data, dimension As Dimension)

        Dim ncount As Integer

        Select Case dimension
            Case Dimension.Vertical
                ncount = 1 * data.Stations.Count - 1
            Case Dimension.Geodetic2D, Dimension.Projected2D
                ncount = 2 * data.Stations.Count - 1
            Case Dimension.Geodetic3D
                ncount = 3 * data.Stations.Count - 1
        End Select

        d = dimension

        Me.data = data

        Nxx = New Matrix(ncount, ncount)
        uxx = New Vector(ncount)

        ' The direction-set block stays Nothing without sets. Later methods test Nss for Nothing
        ' to skip it.
        If data.NuissanceDirectionSets.Count <> 0 Then
            Dim dcount As Integer = data.NuissanceDirectionSets.Count - 1
            Nss = New Double(dcount) {}
            uss = New Vector(dcount, Vector.Type.Column)
            Nxs = New Matrix(ncount, dcount)
        End If

        If data.NuissanceGPSParameters IsNot Nothing Then
            Ngg = New Matrix(3, 3)
            Nxg = New Matrix(ncount, 3)
            ugg = New Vector(3, Vector.Type.Column)
        End If


    End Sub

    Public Sub ResetToZero()

        Nxx.Zero()
        uxx.Zero()

        If data.NuissanceDirectionSets.Count <> 0 Then
            For i As Integer = 0 To Nss.Length - 1
                Nss(i) = 0
            Next
            uss.Zero()
            Nxs.Zero()
        End If

        If data.NuissanceGPSParameters IsNot Nothing Then
            Ngg.Zero()
            Nxg.Zero()
            ugg.Zero()
        End If

    End Sub

    'Precheck to avoid zero columntns matrix singularity
    Public Function PreCheckForZeros() As Boolean

        ' A non-positive diagonal means some unknown received no positive contribution, and the
        ' check stops at the first one.
        For i As Integer = 0 To Nxx.ColumnCount - 1
            If Nxx.Element(i, i) <= 0 Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' The steps must run in this order. Nuisance unknowns are reduced first, then the reduced
    ''' system is factored and solved. Only after that can the solved coordinate corrections be used
    ''' to recover the nuisance corrections.
    ''' </summary>
    Public Function SolveIteration() As Boolean

        If Not ExtractNuissanceParameters() Then Return False

        Try
            ' The factor is kept in a field for ComputeVarianceMatrices. A failed factorisation
            ' shows a message and returns False, and the caller then aborts.
            cholesky = MatLibO.Chol.DecomposeIP(Nxx, 1.0E-08)
        Catch ex As MatLibO.MatrixInverseException
            MsgBox("Cannot solve system of Normal Equations..", MsgBoxStyle.Exclamation, "Adjustment")
            Return False
        End Try

        ' uxx is replaced by the coordinate corrections, which each station reads for its own
        ' unknowns.
        uxx = cholesky.Solve(uxx)

        For Each sta As Station In data.Stations.Values
            sta.AdjustMyCoordinates(uxx, data, d)
        Next

        If Nss IsNot Nothing Then
            AdjustDirectionSetValues()
        End If

        If Ngg IsNot Nothing Then
            AdjustGpsParametersValues()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Any inverse failure in either reduction turns into a False result after a message.
    ''' </summary>
    Public Function ExtractNuissanceParameters() As Boolean

        Try

            If Nss IsNot Nothing Then
                ExtractNuissanceDirectionSetParameters()
            End If

            If Ngg IsNot Nothing Then
                ExtranctNuissanceGPSParameters()
            End If

        Catch ex As MatLibO.MatrixInverseException
            MsgBox("Cannot solve for Nuissance Parameters..", MsgBoxStyle.Exclamation, "Adjustment")
            Return False
        End Try

        Return True

    End Function

    Public Function CoordsConverged(convergence As Double) As Boolean
        ' Converged only when every correction is within 100 times the criterion. Example: a
        ' criterion of 0.001 accepts corrections up to 0.1.
        Return Not uxx.Data.Any(Function(x) Math.Abs(x) > convergence * 100.0)
    End Function

    Public Sub ComputeVarianceMatrices()

        ' Inverts using the factor from the last solve. The nuisance variance steps below then use
        ' Nxx as the coordinate cofactor matrix.
        cholesky.InverseIP(False)


        If Nss IsNot Nothing Then
            CalculateDirectionSetVarianceMatrices()
        End If

        If Ngg IsNot Nothing Then

            CalculateGpsParametersVarianceMatrices()

        End If

    End Sub

    ''' <summary>
    ''' Eliminates the diagonal direction-set block. It subtracts Nxs·Nss⁻¹·uss from uxx and
    ''' Nxs·Nss⁻¹·Nxsᵀ from Nxx.
    ''' </summary>
    Private Sub ExtractNuissanceDirectionSetParameters()

        Dim nxxrows As Integer = Nxx.RowCount
        Dim nss_g As Integer = Nss.GetLength(0)

        Dim Nxxd = Nxx.Data
        Dim Nxs_d = Nxs.Data
        Dim uss_d = uss.Data
        Dim uxx_d = uxx.Data


        ' Example: Nss(0) = 4, uss(0) = 8, row entries 2 and 1. Then uxx(row) drops by 2·8/4 = 4,
        ' Nxx(0,0) by 1, and Nxx(1,0) by 0.5.
        For Row As Integer = 0 To nxxrows - 1

            Dim Nxs_current_row = Nxs_d(Row)
            Dim Nxxrow = Nxxd(Row)

            Dim tmp As Double = 0

            For i = 0 To nss_g - 1
                tmp += Nxs_current_row(i) * uss_d(i) / Nss(i)
            Next

            uxx_d(Row) -= tmp

            ' Only the lower triangle, up to the diagonal, is updated.
            For Column As Integer = 0 To Row
                Dim tmp2 As Double = 0

                For i = 0 To nss_g - 1
                    tmp2 += Nxs_current_row(i) * Nxs_d(Column)(i) / Nss(i)
                Next

                Nxxrow(Column) -= tmp2

            Next

        Next

    End Sub

    Private Sub ExtranctNuissanceGPSParameters()

        ' Ngg is overwritten by its own inverse. AdjustGpsParametersValues and the variance step
        ' depend on it holding the inverse from here on.
        Ngg = Ngg.CholeskyDecomposition(1.0E-10).InverseIP(False)
        Dim increase As Matrix = Nxg * Ngg
        'Subtract nuissance gps params from matrices
        Nxx.SubtractSame(increase * Nxg.Transpose)
        uxx.SubtractSame(increase * ugg)

    End Sub

    Private Sub AdjustDirectionSetValues()

        ' Back-substitution: the remaining right-hand side is divided by the diagonal Nss to give
        ' each set's correction.
        uss -= Nxs.Transpose() * uxx
        Dim i As Integer = 0

        ' Direction sets are matched to index i by list order, so that order must match the order
        ' used when building Nss.
        For Each dir As DirectionSet In data.NuissanceDirectionSets

            uss.Element(i) /= Nss(i)
            ' The correction is divided by 10000 before it is added to the set's value.
            dir.Value += uss.Element(i) / 10000.0
            i += 1
        Next
    End Sub

    Private Sub AdjustGpsParametersValues()

        ' Because Ngg already holds the inverse, this product gives the GPS corrections directly.
        ' Element 0 is the scale and elements 1 to 3 are the rotations.
        Dim v As Vector = ugg - Nxg.Transpose * uxx
        ugg = Ngg * v

        With data.NuissanceGPSParameters
            .LocalScale = ugg.Element(0)
            .LocalRotation(0) = ugg.Element(1)
            .LocalRotation(1) = ugg.Element(2)
            .LocalRotation(2) = ugg.Element(3)
        End With


    End Sub

    ''' <summary>
    ''' For each set: e = Qxx·q, the Nxs column becomes e/Nss, and Nss becomes 1/Nss + qᵀe/Nss².
    ''' Example: Nss = 4 and qᵀe = 2 give 0.25 + 2·0.0625 = 0.375. Only the diagonal is kept, so
    ''' covariances between sets are not.
    ''' </summary>
    Private Sub CalculateDirectionSetVarianceMatrices()

        For i As Integer = 0 To Nss.Length - 1

            Dim q As Vector = Nxs.GetColumn(i)
            Dim e As Vector = Nxx * q

            Dim nsi As Double = 1.0 / Nss(i)
            Dim qt = CDbl(q.Transpose * e)

            For ie As Integer = 0 To Nxs.RowCount - 1
                Nxs.Element(ie, i) = e.Element(ie) * nsi
            Next

            Nss(i) = nsi + qt * (nsi ^ 2.0)
        Next

    End Sub

    Private Sub CalculateGpsParametersVarianceMatrices()

        ' This uses the inverse held in Ngg and the coordinate cofactor held in Nxx. Nxg is
        ' replaced by the result, and Ngg grows by the coordinate contribution before the standard
        ' deviations are taken from its diagonal.
        Dim dumb = Nxx * Nxg * Ngg

        Ngg.AddSame(Ngg * Nxg.Transpose * dumb)

        Nxg = dumb

        With data.NuissanceGPSParameters
            .StandardDevScale = Math.Sqrt(Ngg.Element(0, 0))
            .StandardDevRotation(0) = Math.Sqrt(Ngg.Element(1, 1))
            .StandardDevRotation(1) = Math.Sqrt(Ngg.Element(2, 2))
            .StandardDevRotation(2) = Math.Sqrt(Ngg.Element(3, 3))
        End With

    End Sub

End Class

End Namespace
