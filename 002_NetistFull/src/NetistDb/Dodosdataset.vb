' Holds the height network: a station table and three observation set tables for spirit,
' trigonometric and GPS levelling. The constructor builds the tables, gives the trigonometric
' value and deviation columns non-null defaults, adds all tables and only then links them to
' stations. In the GPS levelling table, the geoid-height difference is an expression computed over
' the linked stations, and GetDefaultSdValues sets its default standard deviation from the
' options.
Namespace NetistDb
Public Class DodosDataSet
Inherits Global.System.Data.DataSet

    Private _stations As Stations1DTable
    Private _spiritLev As LevellingSetTable
    Private _trigLev As TotalStationSetTable
    Private _gpsLev As GpsLevellingSetTable

    Public ReadOnly Property Stations As Stations1DTable
        Get
            Return Me._stations
        End Get
    End Property

    Public ReadOnly Property SpiritLevelling As LevellingSetTable
        Get
            Return Me._spiritLev
        End Get
    End Property

    Public ReadOnly Property TrigLevelling As TotalStationSetTable
        Get
            Return Me._trigLev
        End Get
    End Property

    Public ReadOnly Property GpsLevelling As GpsLevellingSetTable
        Get
            Return Me._gpsLev
        End Get
    End Property

    ''' <summary>
    ''' The difference of two geoid heights of equal accuracy has sqrt(2) times that accuracy, so
    ''' 0.02 gives about 0.0283.
    ''' </summary>
    Public Sub GetDefaultSdValues(ByVal opts As NetistOptions)
        Me._gpsLev.ColumnDNSd.DefaultValue = Math.Sqrt(2) * opts.DefaultGeoidHeightAcc
    End Sub

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "DODOS_DATASET"
        Me._stations = New Stations1DTable()
        Me._spiritLev = New LevellingSetTable()
        Me._trigLev = New TotalStationSetTable()
        Me._trigLev.ColumnZenithValue.AllowDBNull = False
        Me._trigLev.ColumnZenithValue.DefaultValue = 0
        Me._trigLev.ColumnZenithSd.AllowDBNull = False
        Me._trigLev.ColumnZenithSd.DefaultValue = 0.001
        Me._trigLev.ColumnDistanceValue.AllowDBNull = False
        Me._trigLev.ColumnDistanceValue.DefaultValue = 0
        Me._trigLev.ColumnDistanceSd.AllowDBNull = False
        Me._trigLev.ColumnDistanceSd.DefaultValue = 0.01
        Me._gpsLev = New GpsLevellingSetTable
        Me.Tables.AddRange(New System.Data.DataTable() {Me._stations, Me._spiritLev, Me._trigLev, Me._gpsLev})
        ' Must come after AddRange, because BuildRelations walks Me.Tables.
        Me.BuildRelations()
    End Sub

    Private Sub BuildRelations()
        Dim frel As ForeignKeyConstraint

        ' In each table that is an ObservationSetTable, both the AT and the TARGET column must
        ' hold an existing station ID. The relations are created with createConstraints False
        ' because the constraints were added just before, and they provide the names that Parent()
        ' expressions refer to.
        For Each table1 As ObservationSetTable In Me.Tables.OfType(Of ObservationSetTable)()
            frel = New ForeignKeyConstraint(Me._stations.ColumnId, table1.ColumnAt)
            table1.Constraints.Add(frel)
            frel = New ForeignKeyConstraint(Me._stations.ColumnId, table1.ColumnTarget)
            table1.Constraints.Add(frel)

            table1.ParentRelations.Add(New DataRelation(Me._stations.TableName & "_AT_" & table1.TableName, Me._stations.ColumnId, table1.ColumnAt, False))
            table1.ParentRelations.Add(New DataRelation(Me._stations.TableName & "_TARGET_" & table1.TableName, Me._stations.ColumnId, table1.ColumnTarget, False))
        Next
        ''Setting the lev expression
        Dim expression As String = String.Format("Parent({1}).{2} - Parent({0}).{2}", Me._gpsLev.ParentRelations(0).RelationName, Me._gpsLev.ParentRelations(1).RelationName, Me._stations.ColumnGeoidN.ColumnName)
        ' ParentRelations(0) is the AT relation and (1) the TARGET relation, in the order the loop
        ' added them, so DN = N(target) - N(at). A target of 47.30 and an at of 47.10 give 0.20.
        Me._gpsLev.ColumnDN.Expression = expression
    End Sub
End Class
End Namespace
