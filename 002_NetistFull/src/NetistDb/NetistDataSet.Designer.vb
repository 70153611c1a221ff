Option Strict Off
Option Explicit On

Namespace NetistDb
Partial Public Class TotalStationSetTable
    Inherits NetistFull.NetistDb.ObservationSetTable

    Private _colIh As DataColumn
    Private _colTh As DataColumn
    Private _colDsValue As DataColumn
    Private _colDsSd As DataColumn
    Private _colZaValue As DataColumn
    Private _colZaSd As DataColumn

    Public ReadOnly Property ColumnInstrumentHeight As DataColumn
        Get
            Return _colIh
        End Get
    End Property

    Public ReadOnly Property ColumnTargetHeight As DataColumn
        Get
            Return _colTh
        End Get
    End Property


    Public ReadOnly Property ColumnDistanceValue As DataColumn
        Get
            Return _colDsValue
        End Get
    End Property

    Public ReadOnly Property ColumnDistanceSd As DataColumn
        Get
            Return _colDsSd
        End Get
    End Property

    Public ReadOnly Property ColumnZenithValue As DataColumn
        Get
            Return _colZaValue
        End Get
    End Property

    Public ReadOnly Property ColumnZenithSd As DataColumn
        Get
            Return _colZaSd
        End Get
    End Property

    Protected Overrides Function GetRowType() As System.Type
        Return GetType(TotalStationSetRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As System.Data.DataRow
        Return New TotalStationSetRow(builder)
    End Function

    Public Sub Add(ByVal tsRow As TotalStationSetRow)
        Rows.Add(tsRow)
    End Sub

    Public Sub Remove(ByVal tsRow As TotalStationSetRow)
        tsRow.Delete()
    End Sub

    Public Function GetNewTotalStationSetRow() As TotalStationSetRow
        Return DirectCast(NewRow, TotalStationSetRow)
    End Function

    Public Sub New()
        _colIh = New DataColumn("INST_H", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colTh = New DataColumn("TARG_H", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colDsValue = New DataColumn("DS_VALUE", GetType(Double)) With {.AllowDBNull = True}
        _colDsSd = New DataColumn("DS_SD", GetType(Double)) With {.AllowDBNull = True}
        _colZaValue = New DataColumn("ZA_VALUE", GetType(Double)) With {.AllowDBNull = True}
        _colZaSd = New DataColumn("ZA_SD", GetType(Double)) With {.AllowDBNull = True}
        Columns.AddRange(New DataColumn() {_colIh, _colTh, _colDsValue, _colDsSd, _colZaValue, _colZaSd})
    End Sub

    Public Overrides Sub BindToDgv(ByVal dgv As System.Windows.Forms.DataGridView, _
                                   ByVal bs As System.Windows.Forms.BindingSource)
        MyBase.BindToDgv(dgv, bs)

        Dim ihColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colIh.ColumnName, _
            .HeaderText = "Inst Height"}

        dgv.Columns.Add(ihColumn)

        Dim thColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colTh.ColumnName, _
            .HeaderText = "Target Height"}

        dgv.Columns.Add(thColumn)

        Dim dsVColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colDsValue.ColumnName, _
            .HeaderText = "Distance"}

        dgv.Columns.Add(dsVColumn)

        Dim dsSdColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colDsSd.ColumnName, _
            .HeaderText = "Dist StDev"}

        dgv.Columns.Add(dsSdColumn)

        Dim zaColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colZaValue.ColumnName, _
            .HeaderText = "Zenith Angle"}

        dgv.Columns.Add(zaColumn)

        Dim zaSdColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colZaSd.ColumnName, _
            .HeaderText = "Zen StDev"}

        dgv.Columns.Add(zaSdColumn)
    End Sub

    Protected Overrides Function GetSqliteParameters() As System.Collections.Generic.List(Of System.Data.SQLite.SQLiteParameter)
        Dim paramList = MyBase.GetSqliteParameters

        'INST_H
        paramList.Add(New SQLite.SQLiteParameter("@INST_H", DbType.Double, "INST_H"))

        'TARG_H
        paramList.Add(New SQLite.SQLiteParameter("@TARG_H", DbType.Double, "TARG_H"))

        'DS_VALUE
        paramList.Add(New SQLite.SQLiteParameter("@DS_VALUE", DbType.Double, "DS_VALUE"))

        'DS_SD
        paramList.Add(New SQLite.SQLiteParameter("@DS_SD", DbType.Double, "DS_SD"))

        'ZA_VALUE
        paramList.Add(New SQLite.SQLiteParameter("@ZA_VALUE", DbType.Double, "ZA_VALUE"))

        'ZA_SD
        paramList.Add(New SQLite.SQLiteParameter("@ZA_SD", DbType.Double, "ZA_SD"))

        Return paramList
    End Function

    ''' <summary>
    ''' create observation set database adapter specific for
    ''' total station
    ''' </summary>
    Public Overrides Function BuildDatabaseAdapter(connection As System.Data.SQLite.SQLiteConnection, ts As System.Data.SQLite.SQLiteTransaction, Optional ByVal CreateAllCommands As Boolean = True) As System.Data.SQLite.SQLiteDataAdapter
        Dim da = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)
        If Not TypeOf DataSet Is DodosDataSet Then Return da

        Dim sql As New System.Text.StringBuilder()

        sql.Append("SELECT ID,AT,TARGET,INST_H,TARG_H,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,SELEC FROM ")
        sql.Append("OBS_TRIG_LEV;")
        da.SelectCommand.CommandText = sql.ToString()

        If CreateAllCommands = False Then
            Return da
        End If

        sql.Clear()
        sql.AppendLine("INSERT INTO OBS_TRIG_LEV(AT,TARGET,INST_H,TARG_H,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,SELEC)")
        sql.AppendLine("VALUES (@AT,@TARGET,@INST_H,@TARG_H,@DS_VALUE,@DS_SD,@ZA_VALUE,@ZA_SD,@SELEC);")
        sql.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = sql.ToString()

        da.DeleteCommand.CommandText = "DELETE FROM OBS_TRIG_LEV WHERE ID = @OLD_ID;"

        sql.Clear()
        sql.Append("UPDATE OBS_TRIG_LEV SET AT=@AT,TARGET=@TARGET,INST_H=@INST_H,TARG_H=@TARG_H,DS_VALUE=@DS_VALUE,")
        sql.Append("DS_SD=@DS_SD,ZA_VALUE=@ZA_VALUE,ZA_SD=@ZA_SD,SELEC=@SELEC ")
        sql.Append("WHERE ID =@OLD_ID;")
        da.UpdateCommand.CommandText = sql.ToString

        Return da
    End Function
End Class

Partial Public Class TotalStationSetRow
    Inherits NetistFull.NetistDb.ObservationSetRow

    Private _tsSets As TotalStationSetTable

    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        _tsSets = DirectCast(Table, TotalStationSetTable)
    End Sub

    Public Property InstrumentHeight As Double
        Get
            Return Me.Field(Of Double)(_tsSets.ColumnInstrumentHeight)
        End Get
        Set(ByVal value As Double)
            Me.SetField(Of Double)(_tsSets.ColumnInstrumentHeight, value)
        End Set
    End Property

    Public Property TargetHeight As Double
        Get
            Return Me.Field(Of Double)(_tsSets.ColumnTargetHeight)
        End Get
        Set(ByVal value As Double)
            Me.SetField(Of Double)(_tsSets.ColumnTargetHeight, value)
        End Set
    End Property


    Public Property DistanceValue As Double?
        Get
            Return Me.Field(Of Double?)(_tsSets.ColumnDistanceValue)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_tsSets.ColumnDistanceValue, value)
        End Set
    End Property

    Public Property DistanceSd As Double?
        Get
            Return Me.Field(Of Double?)(_tsSets.ColumnDistanceSd)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_tsSets.ColumnDistanceSd, value)
        End Set
    End Property

    Public Property ZenithValue As Double?
        Get
            Return Me.Field(Of Double?)(_tsSets.ColumnZenithValue)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_tsSets.ColumnZenithValue, value)
        End Set
    End Property

    Public Property ZenithSd As Double?
        Get
            Return Me.Field(Of Double?)(_tsSets.ColumnZenithSd)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_tsSets.ColumnZenithSd, value)
        End Set
    End Property

End Class


Partial Public Class TSDirectionSetTable
    Inherits NetistFull.NetistDb.TotalStationSetTable

    Private _colDirSet As DataColumn
    Private _colDirValue As DataColumn
    Private _colDirSd As DataColumn

    Public ReadOnly Property ColumnDirectionSet As DataColumn
        Get
            Return _colDirSet
        End Get
    End Property

    Public ReadOnly Property ColumnDirectionValue As DataColumn
        Get
            Return _colDirValue
        End Get
    End Property

    Public ReadOnly Property ColumnDirectionSd As DataColumn
        Get
            Return _colDirSd
        End Get
    End Property

    Public Sub New()
        TableName = "OBS_TS_DR"

        _colDirSet = New DataColumn("DR_SET", GetType(Integer)) With {.DefaultValue = 1}
        _colDirValue = New DataColumn("DR_VALUE", GetType(Double)) With {.AllowDBNull = True}
        _colDirSd = New DataColumn("DR_SD", GetType(Double)) With {.AllowDBNull = True}
        Columns.AddRange(New DataColumn() {_colDirSet, _colDirValue, _colDirSd})
    End Sub

    Protected Overrides Function GetRowType() As System.Type
        Return GetType(TSDirectionSetRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As System.Data.DataRow
        Return New TSDirectionSetRow(builder)
    End Function

    Public Sub Add(ByVal tsDirSetRow As TSDirectionSetRow)
        Rows.Add(tsDirSetRow)
    End Sub

    Public Sub Remove(ByVal tsDirSetRow As TSDirectionSetRow)
        tsDirSetRow.Delete()
    End Sub

    Public Function GetNewTSDirectionSet() As TSDirectionSetRow
        Return DirectCast(NewRow, TSDirectionSetRow)
    End Function

    Default Public ReadOnly Property TSDirectionSet(ByVal index As Integer) As TSDirectionSetRow
        Get
            Return DirectCast(Rows(index), TSDirectionSetRow)
        End Get
    End Property

    Public Overrides Sub BindToDgv(ByVal dgv As System.Windows.Forms.DataGridView,
                                   ByVal bs As System.Windows.Forms.BindingSource)

        MyBase.BindToDgv(dgv, bs)

        'set number Column
        Dim setColumn = New DataGridViewComboBoxColumn

        Dim comboSets = New Dictionary(Of Integer, String)
        For i = 1 To 10
            comboSets.Add(i, ("Set " & i).ToString)
        Next

        With setColumn
            .DataPropertyName = _colDirSet.ColumnName
            .DataSource = comboSets.ToList
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            .ValueType = GetType(Integer)
            .ValueMember = "Key"
            .DisplayMember = "Value"
            .HeaderText = "Set"
        End With

        dgv.Columns.Insert(2, setColumn)

        'direction column
        Dim projColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colDirValue.ColumnName,
            .HeaderText = "Direction"}

        dgv.Columns.Insert(5, projColumn)

        'direction std dev column
        Dim projSdColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colDirSd.ColumnName,
            .HeaderText = "Dir StDev"}

        dgv.Columns.Insert(6, projSdColumn)

    End Sub

    Public Overrides Function BuildDatabaseAdapter(ByVal connection As System.Data.SQLite.SQLiteConnection, ByVal ts As System.Data.SQLite.SQLiteTransaction, Optional ByVal CreateAllCommands As Boolean = True) As System.Data.SQLite.SQLiteDataAdapter
        Dim da = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)
        Dim sql As New System.Text.StringBuilder()

        sql.Append("SELECT ID,AT,TARGET,INST_H,TARG_H,DR_SET,DR_VALUE,DR_SD,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,SELEC FROM OBS_TS_DR;")
        da.SelectCommand.CommandText = sql.ToString()

        If CreateAllCommands = False Then Return da

        sql.Clear()
        sql.AppendLine("INSERT INTO OBS_TS_DR(AT,TARGET,INST_H,TARG_H,DR_SET,DR_VALUE,DR_SD,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,SELEC)")
        sql.AppendLine("VALUES (@AT,@TARGET,@INST_H,@TARG_H,@DR_SET,@DR_VALUE,@DR_SD,@DS_VALUE,@DS_SD,@ZA_VALUE,@ZA_SD,@SELEC);")
        sql.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = sql.ToString()

        da.DeleteCommand.CommandText = "DELETE FROM OBS_TS_DR WHERE ID = @OLD_ID;"

        sql.Clear()
        sql.Append("UPDATE OBS_TS_DR SET AT=@AT,TARGET=@TARGET,INST_H=@INST_H,TARG_H=@TARG_H,DR_SET=@DR_SET,")
        sql.Append("DR_VALUE=@DR_VALUE,DR_SD=@DR_SD,")
        sql.Append("DS_VALUE=@DS_VALUE,DS_SD=@DS_SD,ZA_VALUE=@ZA_VALUE,ZA_SD=@ZA_SD,SELEC=@SELEC ")
        sql.Append("WHERE ID =@OLD_ID;")
        da.UpdateCommand.CommandText = sql.ToString()

        Return da
    End Function

    Protected Overrides Function GetSqliteParameters() As System.Collections.Generic.List(Of System.Data.SQLite.SQLiteParameter)
        Dim paramList = MyBase.GetSqliteParameters

        'DR_VALUE
        paramList.Add(New SQLite.SQLiteParameter("@DR_VALUE", DbType.Double, "DR_VALUE"))

        'DR_SD
        paramList.Add(New SQLite.SQLiteParameter("@DR_SD", DbType.Double, "DR_SD"))

        'DR_SET
        paramList.Add(New SQLite.SQLiteParameter("@DR_SET", DbType.Int64, "DR_SET"))

        Return paramList
    End Function
End Class

Partial Public Class TSDirectionSetRow
    Inherits NetistFull.NetistDb.TotalStationSetRow

    Private _tsDirTable As TSDirectionSetTable

    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        _tsDirTable = DirectCast(Table, TSDirectionSetTable)
    End Sub

    Public Property DirectionValue As Double?
        Get
            Return Me.Field(Of Double?)(_tsDirTable.ColumnDirectionValue)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_tsDirTable.ColumnDirectionValue, value)
        End Set
    End Property

    Public Property DirectionSd As Double?
        Get
            Return Me.Field(Of Double?)(_tsDirTable.ColumnDirectionSd)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_tsDirTable.ColumnDirectionSd, value)
        End Set
    End Property

    Public Property DirectionSetNumber As Integer
        Get
            Return Me.Field(Of Integer)(_tsDirTable.ColumnDirectionSet)
        End Get
        Set(ByVal value As Integer)
            Me.SetField(Of Integer)(_tsDirTable.ColumnDirectionSet, value)
        End Set
    End Property

End Class


Partial Public Class TSHorizontalAngleSetTable
    Inherits NetistFull.NetistDb.TotalStationSetTable

    Private _colHaBs As DataColumn
    Private _colHaValue As DataColumn
    Private _colHaSd As DataColumn

    Public ReadOnly Property ColumnHorAngleBackSight As DataColumn
        Get
            Return _colHaBs
        End Get
    End Property

    Public ReadOnly Property ColumnHorAngleValue As DataColumn
        Get
            Return _colHaValue
        End Get
    End Property

    Public ReadOnly Property ColumnHorAngleSd As DataColumn
        Get
            Return _colHaSd
        End Get
    End Property

    Public Sub New()
        TableName = "OBS_TS_HA"

        _colHaBs = New DataColumn("HA_BS", GetType(Integer)) With {.AllowDBNull = True}
        _colHaValue = New DataColumn("HA_VALUE", GetType(Double)) With {.AllowDBNull = True}
        _colHaSd = New DataColumn("HA_SD", GetType(Double)) With {.AllowDBNull = True}
        Columns.AddRange(New DataColumn() {_colHaBs, _colHaValue, _colHaSd})
    End Sub

    Protected Overrides Function GetRowType() As System.Type
        Return GetType(TSHorizontalAngleSetRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As System.Data.DataRow
        Return New TSHorizontalAngleSetRow(builder)
    End Function

    Public Sub Add(ByVal tsHorAngleSetRow As TSHorizontalAngleSetRow)
        Rows.Add(tsHorAngleSetRow)
    End Sub

    Public Sub Remove(ByVal tsHorAngleSetRow As TSHorizontalAngleSetRow)
        tsHorAngleSetRow.Delete()
    End Sub

    Public Function GetNewTSHorizontalAngleSet() As TSHorizontalAngleSetRow
        Return DirectCast(NewRow, TSHorizontalAngleSetRow)
    End Function

    Default Public ReadOnly Property TSHorizontalAngleSet(ByVal index As Integer) As TSHorizontalAngleSetRow
        Get
            Return DirectCast(Rows(index), TSHorizontalAngleSetRow)
        End Get
    End Property

    Public Overrides Sub BindToDgv(ByVal dgv As System.Windows.Forms.DataGridView,
                                   ByVal bs As System.Windows.Forms.BindingSource)
        MyBase.BindToDgv(dgv, bs)

        Dim bsColumn = New DataGridViewComboBoxColumn With {
             .DataPropertyName = _colHaBs.ColumnName,
             .DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox,
             .DataSource = Me.NetistDataSet.Stations.DefaultView,
             .ValueMember = Me.NetistDataSet.Stations.ColumnId.ColumnName,
            .DisplayMember = Me.NetistDataSet.Stations.ColumnName.ColumnName,
            .HeaderText = "BackSight"}

        dgv.Columns.Insert(2, bsColumn)

        'horizontal angle value
        Dim haColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colHaValue.ColumnName,
            .HeaderText = "Horizontal Angle"}

        dgv.Columns.Insert(5, haColumn)

        'horizontal angle std dev column
        Dim haSdColumn = New DataGridViewTextBoxColumn With {
            .DataPropertyName = _colHaSd.ColumnName,
            .HeaderText = "HorAngle StDev"}

        dgv.Columns.Insert(6, haSdColumn)
    End Sub

    Public Overrides Function BuildDatabaseAdapter(ByVal connection As System.Data.SQLite.SQLiteConnection, ByVal ts As System.Data.SQLite.SQLiteTransaction, Optional ByVal CreateAllCommands As Boolean = True) As System.Data.SQLite.SQLiteDataAdapter
        Dim da = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)
        Dim sql As New System.Text.StringBuilder()

        sql.Append("SELECT ID,AT,TARGET,INST_H,TARG_H,HA_BS,HA_VALUE,HA_SD,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,SELEC FROM OBS_TS_HA;")
        da.SelectCommand.CommandText = sql.ToString()

        If CreateAllCommands = False Then Return da

        sql.Clear()
        sql.AppendLine("INSERT INTO OBS_TS_HA(AT,TARGET,INST_H,TARG_H,HA_BS,HA_VALUE,HA_SD,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,SELEC)")
        sql.AppendLine("VALUES (@AT,@TARGET,@INST_H,@TARG_H,@HA_BS,@HA_VALUE,@HA_SD,@DS_VALUE,@DS_SD,@ZA_VALUE,@ZA_SD,@SELEC);")
        sql.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = sql.ToString()

        da.DeleteCommand.CommandText = "DELETE FROM OBS_TS_HA WHERE ID = @OLD_ID;"

        sql.Clear()
        sql.Append("UPDATE OBS_TS_HA SET AT=@AT,TARGET=@TARGET,INST_H=@INST_H,TARG_H=@TARG_H,HA_BS=@HA_BS,")
        sql.Append("HA_VALUE=@HA_VALUE,HA_SD=@HA_SD,")
        sql.Append("DS_VALUE=@DS_VALUE,DS_SD=@DS_SD,ZA_VALUE=@ZA_VALUE,ZA_SD=@ZA_SD,SELEC=@SELEC ")
        sql.Append("WHERE ID =@OLD_ID;")

        da.UpdateCommand.CommandText = sql.ToString()

        Return da
    End Function

    Protected Overrides Function GetSqliteParameters() As System.Collections.Generic.List(Of System.Data.SQLite.SQLiteParameter)
        Dim paramList = MyBase.GetSqliteParameters

        'HA_VALUE
        paramList.Add(New SQLite.SQLiteParameter("@HA_VALUE", DbType.Double, "HA_VALUE"))

        'HA_SD
        paramList.Add(New SQLite.SQLiteParameter("@HA_SD", DbType.Double, "HA_SD"))

        'HA_BS
        paramList.Add(New SQLite.SQLiteParameter("@HA_BS", DbType.Int64, "HA_BS"))

        Return paramList
    End Function

End Class

Partial Public Class TSHorizontalAngleSetRow
    Inherits NetistFull.NetistDb.TotalStationSetRow

    Private _haSetTable As TSHorizontalAngleSetTable

    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        _haSetTable = DirectCast(Table, TSHorizontalAngleSetTable)
    End Sub

    Public Property HorizontalAngleValue As Double?
        Get
            Return Me.Field(Of Double?)(_haSetTable.ColumnHorAngleValue)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_haSetTable.ColumnHorAngleValue, value)
        End Set
    End Property

    Public Property HorizontalAngleSd As Double?
        Get
            Return Me.Field(Of Double?)(_haSetTable.ColumnHorAngleSd)
        End Get
        Set(ByVal value As Double?)
            Me.SetField(Of Double?)(_haSetTable.ColumnHorAngleSd, value)
        End Set
    End Property

    Public Property BackSightStationId As Integer?
        Get
            Return Me.Field(Of Integer?)(_haSetTable.ColumnHorAngleBackSight)
        End Get
        Set(ByVal value As Integer?)
            Me.SetField(Of Integer?)(_haSetTable.ColumnHorAngleBackSight, value)
        End Set
    End Property

    Public Property BackSightStationRow As StationRow
        Get
            Return DirectCast(_haSetTable.NetistDataSet.Stations.Rows.Find(BackSightStationId), StationRow)
        End Get
        Set(ByVal value As StationRow)
            Me.SetField(Of Integer)(_haSetTable.ColumnHorAngleBackSight, value.StationId)
        End Set
    End Property
End Class

End Namespace
