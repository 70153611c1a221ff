' Holds the full network in memory: the station table, per-station variances and one table per
' observation kind (total-station directions and horizontal angles, GPS baselines, azimuths and
' levelling). The constructor creates the tables and adds them to the DataSet, and only then ties
' them to stations through constraints and relations. The options object is stored here so tables
' can reach it through their DataSet, as StationsTable does when it builds its grid.
Imports System.Data.SQLite
Imports System.Linq

Namespace NetistDb
Public Class NetistDataSet
    Inherits DataSet

#Region " Data Properties "

    ''' <summary>
    ''' Set by the second constructor or by the property; the parameterless constructor leaves it
    ''' Nothing.
    ''' </summary>
    Private _netOpts As NetistOptions
    Private _stations As StationsTable
    Private _stVariances As StationVarianceTable
    Private _tsDirSets As TSDirectionSetTable
    Private _tsHorSets As TSHorizontalAngleSetTable
    Private _gpsSets As GpsBaselineSetTable
    Private _azimSets As AzimuthSetTable
    Private _levSets As LevellingSetTable

    Public Property NetistOptions As NetistOptions
        Get
            Return Me._netOpts
        End Get
        Set(ByVal value As NetistOptions)
            Me._netOpts = value
        End Set
    End Property

    Public ReadOnly Property Stations As StationsTable
        Get
            Return Me._stations
        End Get
    End Property

    Public ReadOnly Property StationVariances As StationVarianceTable
        Get
            Return Me._stVariances
        End Get
    End Property

    Public ReadOnly Property TSDirectionSets As TSDirectionSetTable
        Get
            Return Me._tsDirSets
        End Get
    End Property

    Public ReadOnly Property TSHorizontalAngleSets As TSHorizontalAngleSetTable
        Get
            Return Me._tsHorSets
        End Get
    End Property

    Public ReadOnly Property GpsBaselineSets As GpsBaselineSetTable
        Get
            Return Me._gpsSets
        End Get
    End Property

    Public ReadOnly Property AzimuthSets As AzimuthSetTable
        Get
            Return Me._azimSets
        End Get
    End Property

    Public ReadOnly Property LevellingSets As LevellingSetTable
        Get
            Return Me._levSets
        End Get
    End Property

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Standard constructor of a new Netist DataSet
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.DataSetName = "NETIST_DATA"

        Me._stations = New StationsTable
        Me._stVariances = New StationVarianceTable
        Me._tsDirSets = New TSDirectionSetTable
        Me._tsHorSets = New TSHorizontalAngleSetTable
        Me._gpsSets = New GpsBaselineSetTable
        Me._azimSets = New AzimuthSetTable
        Me._levSets = New LevellingSetTable

        Me.Tables.AddRange(New DataTable() {Me._stations, Me._stVariances, Me._tsDirSets, Me._tsHorSets, Me._gpsSets, Me._azimSets, Me._levSets})
        Me.AddForeignKeys()
    End Sub

    ''' <summary>
    ''' Constructor of a new Netist DataSet with the specified NETIST options.
    ''' </summary>
    ''' <param name="options">NETIST options</param>
    Public Sub New(ByVal options As NetistOptions)
        ' Chaining to New() first builds the tables and keys, so only the options are left to
        ' store.
        Me.New()
        Me._netOpts = options
    End Sub

#End Region

    ''' <summary>
    ''' Every reference to a station, whether from a variance row, an AT, a TARGET or a backsight,
    ''' must match an existing station ID. While constraints are enforced, adding a row with an
    ''' unknown ID throws a constraint exception.
    ''' </summary>
    Private Sub AddForeignKeys()
        Dim frel As ForeignKeyConstraint

        frel = New ForeignKeyConstraint(Me._stations.ColumnId, Me._stVariances.ColumnId)
        Me._stVariances.Constraints.Add(frel)

        ' Relations are created without their own constraints, since the foreign keys above
        ' already enforce the link. Their names, such as STATIONS_AT_ and STATIONS_TARGET_
        ' followed by the table name, are how those relations are looked up.
        For Each table1 As ObservationSetTable In Me.Tables.OfType(Of ObservationSetTable)()
            frel = New ForeignKeyConstraint(Me._stations.ColumnId, table1.ColumnAt)
            table1.Constraints.Add(frel)
            frel = New ForeignKeyConstraint(Me._stations.ColumnId, table1.ColumnTarget)
            table1.Constraints.Add(frel)
            table1.ParentRelations.Add(New DataRelation(Me._stations.TableName & "_AT_" & table1.TableName, Me._stations.ColumnId, table1.ColumnAt, False))
            table1.ParentRelations.Add(New DataRelation(Me._stations.TableName & "_TARGET_" & table1.TableName, Me._stations.ColumnId, table1.ColumnTarget, False))
        Next

        ' Horizontal angle sets also reference a backsight station, so they get a third key and
        ' relation.
        frel = New ForeignKeyConstraint(Me._stations.ColumnId, Me._tsHorSets.ColumnHorAngleBackSight)
        Me._tsHorSets.Constraints.Add(frel)
        Me._tsHorSets.ParentRelations.Add(New DataRelation(Me._stations.TableName & "_BS_" & Me._tsHorSets.TableName, Me._stations.ColumnId, Me._tsHorSets.ColumnHorAngleBackSight, False))
    End Sub

End Class
End Namespace
