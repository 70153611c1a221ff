' Keeps GPS-levelling observations in memory and maps them to the SQLite table OBS_GPS_LEV.
' GpsLevellingSetTable adds four Double columns to those of ObservationSetTable. Three of them,
' Dh_VALUE, Dh_SD and DN_SD, take part in the SELECT, INSERT and UPDATE statements and have
' matching parameters, while DN_VALUE appears in none of them and stays in memory only.
' GpsLevellingSetRow is the typed row the table creates, with one property per added column.
Imports System.Text
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite


Namespace NetistDb

''' <summary>
''' Table of Gps-Levelling sets
''' </summary>

Public Class GpsLevellingSetTable : Inherits ObservationSetTable

#Region "Fields"

    'Declare columns
    ''' <summary>
    ''' Height difference column
    ''' </summary>
    Private _colDhValue As DataColumn
    ''' <summary>
    ''' Height difference standard deviation
    ''' </summary>
    Private _colDhSd As DataColumn
    ''' <summary>
    ''' Not height difference standard deviation
    ''' </summary>
    Private _colDNSd As DataColumn

    ''' <summary>
    ''' Not height difference
    ''' </summary>
    Private _colDN As DataColumn
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets Dh value
    ''' </summary>
    Public ReadOnly Property ColumnDhValue As DataColumn
        Get
            Return _colDhValue
        End Get
    End Property

    ''' <summary>
    ''' Gets Dh standard deviation
    ''' </summary>
    Public ReadOnly Property ColumnDhSd As DataColumn
        Get
            Return _colDhSd
        End Get
    End Property

    ''' <summary>
    ''' Gets not Dh standard deviation
    ''' </summary>
    Public ReadOnly Property ColumnDNSd As DataColumn
        Get
            Return _colDNSd
        End Get
    End Property

    ''' <summary>
    ''' Gets not dh value 
    ''' </summary>
    Public ReadOnly Property ColumnDN As DataColumn
        Get
            Return _colDN
        End Get
    End Property

    ''' <summary>
    ''' Rows.Item throws IndexOutOfRangeException outside 0 to Rows.Count - 1; rows deleted through
    ''' Remove keep their index until changes are accepted.
    ''' </summary>
    Default Public ReadOnly Property GpsLevellingSet(ByVal index As Integer) As GpsLevellingSetRow
        Get
            Return CType(Rows.Item(index), GpsLevellingSetRow)
        End Get
    End Property


#End Region

    ''' <summary>
    ''' These two hooks make every row created by NewRow or Fill a GpsLevellingSetRow, so the casts
    ''' in this file hold.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(GpsLevellingSetRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New GpsLevellingSetRow(builder)
    End Function

    Public Sub Add(ByVal row As GpsLevellingSetRow)
        Rows.Add(CType(row, DataRow))
    End Sub

    ''' <summary>
    ''' For a row still in the Added state, Delete removes it from Rows at once, since nothing was
    ''' saved for it.
    ''' </summary>
    Public Sub Remove(ByVal row As GpsLevellingSetRow)
        ' Delete marks a loaded row as Deleted, so a later adapter Update sends a DELETE for
        ' this row.
        row.Delete()
    End Sub

    Public Function GetNewGpsLevellingSet() As GpsLevellingSetRow
        Return CType(NewRow(), GpsLevellingSetRow)
    End Function

    Public Sub New()

        TableName = "OBS_GPS_LEV"

        'Define columns
        _colDhValue = New DataColumn("Dh_VALUE", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        ' New rows start with Dh_SD 0.01 here and DN_SD 0.05 below from the column defaults, so
        ' both satisfy their non-null rule before any input.
        _colDhSd = New DataColumn("Dh_SD", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.01R}
        ' Unlike the other columns, DN_VALUE has no default and allows DBNull, so a new or loaded
        ' row holds DBNull here until something sets it.
        _colDN = New DataColumn("DN_VALUE", GetType(Double))
        _colDN.ReadOnly = True
        _colDNSd = New DataColumn("DN_SD", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.05R}

        Columns.AddRange({_colDhValue, _colDhSd, _colDNSd, _colDN})

    End Sub

    ''' <summary>
    ''' Appends one parameter per stored column; no parameter is made for DN_VALUE, matching its
    ''' absence from every statement below.
    ''' </summary>
    Protected Overrides Function GetSqliteParameters() As List(Of System.Data.SQLite.SQLiteParameter)
        Dim parameters As List(Of SQLiteParameter) = MyBase.GetSqliteParameters()

        parameters.Add(New SQLiteParameter("@Dh_VALUE", DbType.Double, "Dh_VALUE"))
        parameters.Add(New SQLiteParameter("@Dh_SD", DbType.Double, "Dh_SD"))
        parameters.Add(New SQLiteParameter("@DN_SD", DbType.Double, "DN_SD"))

        Return parameters
    End Function

    Public Overrides Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction,
                                                    Optional ByVal CreateAllCommands As Boolean = True) As SQLiteDataAdapter

        Dim da As SQLiteDataAdapter = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)

        Dim builder As New StringBuilder
        'SELECT
        builder.Append("SELECT ID,AT,TARGET,Dh_VALUE,Dh_SD,DN_SD,SELEC FROM OBS_GPS_LEV;")
        ' Fill pairs result columns with DataTable columns by name, so Dh_VALUE, Dh_SD and DN_SD
        ' must match the names given in the constructor.
        da.SelectCommand.CommandText = builder.ToString

        ' With the flag False only the SELECT text is replaced, and the adapter is returned for
        ' reading.
        If CreateAllCommands = False Then Return da

        'insert
        builder.Clear()
        builder.AppendLine("INSERT INTO OBS_GPS_LEV(AT,TARGET,Dh_VALUE,Dh_SD,DN_SD,SELEC) VALUES (@AT,@TARGET,@Dh_VALUE,@Dh_SD,@DN_SD,@SELEC);")
        ' Returns the new rowid as ID so the adapter can write it into the inserted row, which
        ' later UPDATE and DELETE statements locate by @OLD_ID.
        builder.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = builder.ToString

        da.DeleteCommand.CommandText = "DELETE FROM OBS_GPS_LEV WHERE ID = @OLD_ID;"

        da.UpdateCommand.CommandText = "UPDATE OBS_GPS_LEV SET AT=@AT,TARGET=@TARGET,Dh_VALUE=@Dh_VALUE,Dh_SD=@Dh_SD,DN_SD=@DN_SD,SELEC=@SELEC WHERE ID=@OLD_ID;"

        Return da

    End Function

End Class

''' <summary>
''' Table row of Gps-Levelling sets
''' </summary>

Public Class GpsLevellingSetRow : Inherits ObservationSetRow

#Region "Fields"
    Dim _gpsLevTable As GpsLevellingSetTable
#End Region

    Protected Friend Sub New(ByVal builder As DataRowBuilder)

        MyBase.New(builder)

        ' Me.Table is already set by the DataRow base constructor, so the typed table can be
        ' cached here for the property accessors.
        _gpsLevTable = CType(Me.Table, GpsLevellingSetTable)

    End Sub

#Region "Properties"

    Public Property DhValue As Double
        Get
            Return Field(Of Double)(_gpsLevTable.ColumnDhValue)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_gpsLevTable.ColumnDhValue, value)
        End Set
    End Property

    Public Property DhSd As Double
        Get
            Return Field(Of Double)(_gpsLevTable.ColumnDhSd)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_gpsLevTable.ColumnDhSd, value)
        End Set
    End Property

    Public Property DNValue As Double
        Get
            Return Field(Of Double)(_gpsLevTable.ColumnDN)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_gpsLevTable.ColumnDN, value)
        End Set
    End Property

    Public Property DNSd As Double
        Get
            Return Field(Of Double)(_gpsLevTable.ColumnDNSd)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_gpsLevTable.ColumnDNSd, value)
        End Set
    End Property


#End Region


End Class

End Namespace
