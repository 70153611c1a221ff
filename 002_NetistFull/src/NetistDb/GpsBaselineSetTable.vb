' Holds GPS baseline observations in memory and maps them to the SQLite table OBS_GPS; each
' observation is a three-component vector with its variance-covariance values. GpsBaselineSetTable
' defines nine Double columns on top of ObservationSetTable, builds the OBS_GPS statements and
' their parameters for the data adapter, and adds the nine fields to a DataGridView.
' GpsBaselineSetRow is the typed row the table creates. Rather than flat properties, it groups its
' fields into two helper objects: Vector for DX, DY and DZ, and Variance for the six Q values,
' both reading and writing straight through to the row's columns.
Imports System.Text
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite


Namespace NetistDb

''' <summary>
''' Table of baseline sets
''' </summary>

Public Class GpsBaselineSetTable : Inherits ObservationSetTable

#Region "Fields"

    'Declare columns
    ''' <summary>
    ''' Column DX holds the values of the x-component of the baseline vector in the local topocentric reference system of the 'AT' station. 
    ''' </summary>
    Private _colDx As DataColumn
    ''' <summary>
    ''' Column DY holds the values of the y-component of the baseline vector in the local topocentric reference system of the 'AT' station. 
    ''' </summary>
    Private _colDy As DataColumn
    ''' <summary>
    ''' Column DZ holds the values of the z-component of the baseline vector in the local topocentric reference system of the 'AT' station. 
    ''' </summary>
    Private _colDz As DataColumn

    '''<summary>
    '''Holds parameters of the variance-covariance matrices
    '''</summary>
    '''<remarks>
    '''Parameter QXX holds the value <value>Var(DX)</value>
    '''</remarks>
    Private _colQxx As DataColumn
    '''<summary>
    '''Holds parameters of the variance-covariance matrices
    '''</summary>
    Private _colQxy As DataColumn
    ''' <summary>
    ''' QXZ, QYY, QYZ and QZZ complete the six distinct entries of a symmetric 3x3 matrix, so QYX,
    ''' QZX and QZY are never stored: they equal QXY, QXZ and QYZ.
    ''' </summary>
    Private _colQxz As DataColumn
    Private _colQyy As DataColumn
    Private _colQyz As DataColumn
    Private _colQzz As DataColumn


#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the x-component of the baseline vector in the local topocentric reference system of 'AT' station. 
    ''' </summary>
    Public ReadOnly Property ColumnDX As DataColumn
        Get
            Return _colDx
        End Get
    End Property
    ''' <summary>
    ''' Gets the y-component of the baseline vector in the local topocentric reference system of 'AT' station. 
    ''' </summary>
    Public ReadOnly Property ColumnDY As DataColumn
        Get
            Return _colDy
        End Get
    End Property
    ''' <summary>
    ''' Gets the z-component of the baseline vector in the local topocentric reference system of 'AT' station. 
    ''' </summary>
    Public ReadOnly Property ColumnDZ As DataColumn
        Get
            Return _colDz
        End Get
    End Property

    ''' <summary>
    ''' Gets the Qxx variance-covariance parameter
    ''' </summary>
    Public ReadOnly Property ColumnQxx As DataColumn
        Get
            Return _colQxx
        End Get
    End Property

    ''' <summary>
    ''' Gets the Qxy variance-covariance parameter
    ''' </summary>
    Public ReadOnly Property ColumnQxy As DataColumn
        Get
            Return _colQxy
        End Get
    End Property

    ''' <summary>
    ''' Gets the Qxz variance-covariance parameter
    ''' </summary>
    Public ReadOnly Property ColumnQxz As DataColumn
        Get
            Return _colQxz
        End Get
    End Property

    ''' <summary>
    ''' Gets the Qyy variance-covariance parameter
    ''' </summary>
    Public ReadOnly Property ColumnQyy As DataColumn
        Get
            Return _colQyy
        End Get
    End Property

    ''' <summary>
    ''' Gets the Qyz variance-covariance parameter
    ''' </summary>
    Public ReadOnly Property ColumnQyz As DataColumn
        Get
            Return _colQyz
        End Get
    End Property

    ''' <summary>
    ''' Gets the Qzz variance-covariance parameter
    ''' </summary>
    Public ReadOnly Property ColumnQzz As DataColumn
        Get
            Return _colQzz
        End Get
    End Property

    'indexer
    Default Public ReadOnly Property GpsBaselineSet(ByVal index As Integer) As GpsBaselineSetRow
        Get
            ' Rows.Item throws IndexOutOfRangeException outside 0 to Rows.Count - 1, and a row
            ' deleted by Remove keeps its index until changes are accepted, with its fields
            ' unreadable.
            Return CType(Rows.Item(index), GpsBaselineSetRow)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' DataTable consults GetRowType and NewRowFromBuilder whenever it makes a row, through NewRow
    ''' or Fill, which is what makes the casts to GpsBaselineSetRow here valid.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(GpsBaselineSetRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New GpsBaselineSetRow(builder)
    End Function

    ''' <summary>
    ''' Pass a row from GetNewGpsBaselineSet on this table; Rows.Add throws if the row already
    ''' belongs to a table, and it enforces the non-null rule on all nine columns.
    ''' </summary>
    Public Sub Add(ByVal row As GpsBaselineSetRow)
        Rows.Add(CType(row, DataRow))
    End Sub

    ''' <summary>
    ''' Delete marks a loaded row as Deleted, so a later adapter Update sends a DELETE for it.
    ''' </summary>
    Public Sub Remove(ByVal row As GpsBaselineSetRow)
        row.Delete()
    End Sub

    ''' <summary>
    ''' The returned row is detached, carries the column defaults, and joins the table only through
    ''' Add.
    ''' </summary>
    Public Function GetNewGpsBaselineSet() As GpsBaselineSetRow
        Return CType(NewRow(), GpsBaselineSetRow)
    End Function

    Public Sub New()

        TableName = "OBS_GPS"

        'Define columns
        _colDx = New DataColumn("DX", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colDy = New DataColumn("DY", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colDz = New DataColumn("DZ", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        ' The Q defaults are variances: 0.0001 on each diagonal means a standard deviation of
        ' sqrt(0.0001) = 0.01 per component, and the zero off-diagonal defaults mean the
        ' components start uncorrelated.
        _colQxx = New DataColumn("QXX", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.0001R}
        _colQxy = New DataColumn("QXY", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colQxz = New DataColumn("QXZ", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colQyy = New DataColumn("QYY", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.0001R}
        _colQyz = New DataColumn("QYZ", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colQzz = New DataColumn("QZZ", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.0001R}

        ' AddRange order sets the column order of the DataTable; the SQL and the grid both name
        ' their columns, so neither depends on this order.
        Columns.AddRange({_colDx, _colDy, _colDz, _colQxx, _colQxy, _colQxz, _colQyy, _colQyz, _colQzz})

    End Sub

    Public Overrides Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction,
                                                    Optional ByVal CreateAllCommands As Boolean = True) As SQLiteDataAdapter

        ' Starts from the adapter the base class builds with the same connection, transaction and
        ' flag; only the CommandText values are replaced below.
        Dim da As SQLiteDataAdapter = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)

        Dim builder As New StringBuilder
        'SELECT
        builder.Append("SELECT ID,AT,TARGET,DX,DY,DZ,QXX,QXY,QXZ,QYY,QYZ,QZZ,SELEC FROM OBS_GPS;")
        ' Fill pairs result columns with DataTable columns by name, so each name in this list must
        ' match a ColumnName set in the constructor.
        da.SelectCommand.CommandText = builder.ToString

        ' With the flag False only the SELECT text is replaced, and the adapter is returned for
        ' reading.
        If CreateAllCommands = False Then Return da

        'insert
        builder.Clear()
        builder.AppendLine("INSERT INTO OBS_GPS (AT,TARGET,DX,DY,DZ,QXX,QXY,QXZ,QYY,QYZ,QZZ,SELEC)")
        builder.AppendLine("VALUES (@AT,@TARGET,@DX,@DY,@DZ,@QXX,@QXY,@QXZ,@QYY,@QYZ,@QZZ,@SELEC);")
        ' The trailing SELECT returns the new rowid as ID so the adapter can copy it into the
        ' inserted row, which later UPDATE and DELETE statements locate by @OLD_ID.
        builder.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = builder.ToString

        da.DeleteCommand.CommandText = "DELETE FROM OBS_GPS WHERE ID = @OLD_ID;"

        ' The builder still holds the INSERT text, so it must be cleared before the UPDATE is
        ' assembled.
        builder.Clear()
        ' Append adds no separator, so this fragment must keep its trailing comma for the two
        ' parts to join into one valid SET list.
        builder.Append("UPDATE OBS_GPS SET AT=@AT,TARGET=@TARGET,DX=@DX,DY=@DY,DZ=@DZ,")
        builder.Append("QXX=@QXX,QXY=@QXY,QXZ=@QXZ,QYY=@QYY,QYZ=@QYZ,QZZ=@QZZ,SELEC=@SELEC WHERE ID =@OLD_ID;")
        da.UpdateCommand.CommandText = builder.ToString

        Return da

    End Function

    ''' <summary>
    ''' Appends the nine column parameters to the base list; each name matches a placeholder in the
    ''' INSERT and UPDATE text, and the third argument is the DataTable column the adapter reads the
    ''' value from.
    ''' </summary>
    Protected Overrides Function GetSqliteParameters() As List(Of System.Data.SQLite.SQLiteParameter)

        Dim parameters As List(Of SQLiteParameter) = MyBase.GetSqliteParameters()

        parameters.Add(New SQLiteParameter("@DX", DbType.Double, "DX"))
        parameters.Add(New SQLiteParameter("@DY", DbType.Double, "DY"))
        parameters.Add(New SQLiteParameter("@DZ", DbType.Double, "DZ"))

        parameters.Add(New SQLiteParameter("@QXX", DbType.Double, "QXX"))
        parameters.Add(New SQLiteParameter("@QXY", DbType.Double, "QXY"))
        parameters.Add(New SQLiteParameter("@QXZ", DbType.Double, "QXZ"))
        parameters.Add(New SQLiteParameter("@QYY", DbType.Double, "QYY"))
        parameters.Add(New SQLiteParameter("@QYZ", DbType.Double, "QYZ"))
        parameters.Add(New SQLiteParameter("@QZZ", DbType.Double, "QZZ"))

        Return parameters

    End Function

    Public Overrides Sub BindToDgv(dgv As DataGridView, bs As BindingSource)

        ' The base call must run first: the rename below indexes column 1 of the grid, which
        ' throws ArgumentOutOfRangeException if the base call added fewer than two columns.
        MyBase.BindToDgv(dgv, bs)

        'Change the name from To to 'To Station'
        dgv.Columns(1).HeaderText = "To Station"

        Dim tbxCol As DataGridViewTextBoxColumn

        ' Each grid column binds by DataPropertyName to the DataTable column name, and the columns
        ' appear after the base ones in the order added here.
        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colDx.ColumnName, .HeaderText = "Delta X"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colDy.ColumnName, .HeaderText = "Delta Y"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colDz.ColumnName, .HeaderText = "Delta Z"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colQxx.ColumnName, .HeaderText = "Var Qxx"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colQxy.ColumnName, .HeaderText = "Var Qxy"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colQxz.ColumnName, .HeaderText = "Var Qxz"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colQyy.ColumnName, .HeaderText = "Var Qyy"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colQyz.ColumnName, .HeaderText = "Var Qyz"}
        dgv.Columns.Add(tbxCol)

        tbxCol = New DataGridViewTextBoxColumn With {.DataPropertyName = _colQzz.ColumnName, .HeaderText = "Var Qzz"}
        dgv.Columns.Add(tbxCol)

    End Sub

End Class

''' <summary>
''' Table row of baseline sets
''' </summary>

Public Class GpsBaselineSetRow : Inherits ObservationSetRow

#Region "Fields"

    ''' <summary>
    ''' Cached typed table, so Vector and Variance can reach the column objects; the helper classes
    ''' are nested, which lets them read this private field.
    ''' </summary>
    Dim _gpsTable As GpsBaselineSetTable
    Dim _vector As GpsBaselineSetVector
    Dim _variance As GpsBaselineSetVariance
#End Region

    ''' <summary>
    ''' The DataRow base constructor attaches the row to its table, so Me.Table is already valid
    ''' here; both helpers are made once and kept for the row's lifetime.
    ''' </summary>
    Protected Friend Sub New(ByVal builder As DataRowBuilder)

        MyBase.New(builder)
        _gpsTable = CType(Me.Table, GpsBaselineSetTable)
        _vector = New GpsBaselineSetVector(Me)
        _variance = New GpsBaselineSetVariance(Me)

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Returns the same helper every time; it holds no copy of the data, so setting Vector.DeltaX
    ''' changes the row's DX column at once.
    ''' </summary>
    Public ReadOnly Property Vector As GpsBaselineSetVector
        Get
            Return _vector
        End Get
    End Property

    Public ReadOnly Property Variance As GpsBaselineSetVariance
        Get
            Return _variance
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Wraps a row so its DX, DY and DZ columns read as DeltaX, DeltaY and DeltaZ; every get and
    ''' set goes straight through Field and SetField on that row.
    ''' </summary>
    Public Class GpsBaselineSetVector
        Inherits Object

        Dim _set As GpsBaselineSetRow

        Public Sub New(ByVal gpsSet As GpsBaselineSetRow)
            _set = gpsSet
        End Sub

        ''' <summary>
        ''' Field(Of Double) throws on DBNull, which the non-null rule and default on these columns
        ''' keep out of rows made by NewRow.
        ''' </summary>
        Public Property DeltaX As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnDX)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnDX, value)
            End Set
        End Property

        Public Property DeltaY As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnDY)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnDY, value)
            End Set
        End Property

        Public Property DeltaZ As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnDZ)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnDZ, value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Exposes the six stored Q values of the row; mirrored entries such as Qyx are not offered, so
    ''' callers use Qxy and the like in their place.
    ''' </summary>
    Public Class GpsBaselineSetVariance
        Inherits Object

        Dim _set As GpsBaselineSetRow

        Public Sub New(ByVal gpsSet As GpsBaselineSetRow)
            _set = gpsSet
        End Sub

        ''' <summary>
        ''' SetField goes through the DataRow indexer, so column constraints and change events apply
        ''' and the row is marked Modified for the next adapter update.
        ''' </summary>
        Public Property Qxx As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnQxx)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnQxx, value)
            End Set
        End Property

        Public Property Qxy As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnQxy)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnQxy, value)
            End Set
        End Property

        Public Property Qxz As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnQxz)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnQxz, value)
            End Set
        End Property

        Public Property Qyy As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnQyy)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnQyy, value)
            End Set
        End Property

        Public Property Qyz As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnQyz)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnQyz, value)
            End Set
        End Property

        Public Property Qzz As Double
            Get
                Return _set.Field(Of Double)(_set._gpsTable.ColumnQzz)
            End Get
            Set(ByVal value As Double)
                _set.SetField(Of Double)(_set._gpsTable.ColumnQzz, value)
            End Set
        End Property

    End Class


End Class


End Namespace
