' Reads a project's stations and selected observations from its SQLite database and packs them
' into an Adjustment.Data object ready for network adjustment. GetDataForAdjustment opens a single
' connection and one SQLiteCommand, then passes that command to each reader method in turn. Each
' method overwrites CommandText, drains its reader inside a Using block, and appends to the shared
' data object. Stations must be loaded first, because the variance reader looks stations up by
' database ID. Which observation readers run depends on the chosen adjustment dimension.
Imports System.Data.SQLite
Imports MatLibO

''' <summary>
''' Class responsible for preparing network adjustment input data based on the current project <see cref="InputDataAdapter">adapter for reading data from database.</see> 
''' </summary>
''' <remarks>Data is properly arranged so it can be used directly to compute network adjustment.</remarks>
Public Class AdjustmentDataAdapter

    ''' <summary>SQLite connection string.</summary>
    Protected connString As String
    ''' <summary>Geoproject object.</summary>
    Protected prj As GeoProject

    ''' <summary>Class constructor.</summary>
    ''' <param name="project">Geoproject object.</param>
    ''' <param name="connString">SQLite connection string.</param>
    Public Sub New(project As GeoProject, connString As String)
        Me.connString = connString
        Me.prj = project
    End Sub

#Region "Data reading"

    ''' <summary>
    ''' Main function for reading data from database.
    ''' </summary>
    ''' <param name="adjustmentDimension">Adjustment dimension</param>
    ''' <returns>Input data for adjustment.</returns>
    Public Function GetDataForAdjustment(adjustmentDimension As Adjustment.Dimension) As Adjustment.Data
        ' The data object is built from the project options; its ProjectionFormula and
        ' Options.AverageScaleFactor are read later, during station conversion and horizontal
        ' distance creation.
        Dim data As New Adjustment.Data(Me.prj.ProjectOptions)
        Using dbConn As New SQLiteConnection(Me.connString)
            dbConn.Open()
            ' One command object is reused by every reader below, which works only because each
            ' reader is closed by its Using block before the next CommandText is set.
            Using cmd As New SQLiteCommand(dbConn)
                'Stations
                GetStations(cmd, adjustmentDimension, data)
                ' Must follow GetStations: it indexes adjData.Stations by station ID, and those
                ' entries exist only after the stations have been read.
                GetAprioriVariancesForStations(cmd, data)
                'Observations
                GetAzimuthObservations(cmd, data)
                ' Azimuths above are read for every dimension; the 2D branch adds only reduced
                ' total-station data, while the 3D branch adds raw total-station data, GPS
                ' baselines and levelling. Any other dimension has already ended in GetStations
                ' with an exception.
                If adjustmentDimension = Adjustment.Dimension.Projected2D Or adjustmentDimension = Adjustment.Dimension.Geodetic2D Then
                    Get2DTotalStationObservations(cmd, data)
                ElseIf adjustmentDimension = Adjustment.Dimension.Geodetic3D Then
                    ' Call order inside this branch only decides the order in which observation
                    ' groups are appended to data.Observations.
                    Get3DTotalStationObservations(cmd, data)
                    GetGPSBaselinesObservations(cmd, data)
                    GetLevellingObservations(cmd, data)
                End If
            End Using
            dbConn.Close()
        End Using
        Return data
    End Function

    ''' <summary>
    ''' Picks a conversion delegate from the adjustment dimension and the project's stored
    ''' coordinate type, then reads every row of STATIONS through it, so all stations are converted
    ''' the same way. Stations land in adjData.Stations keyed by database ID, each carrying a
    ''' zero-based sequential index in read order.
    ''' </summary>
    Private Sub GetStations(cmd As SQLiteCommand, dimension As Adjustment.Dimension, adjData As Adjustment.Data)
        Dim stFunc As Func(Of Integer, String, Double(), Adjustment.Station) 'Function responsible for creating station object with appropriate coordinates
        'Function used to create station object
        If (dimension = Adjustment.Dimension.Geodetic2D Or dimension = Adjustment.Dimension.Geodetic3D) Then 'Adjustment of geodetic networks
            ' For geodetic adjustment, stored geodetic coordinates (degrees) become radians, while
            ' stored projected coordinates are first converted to geodetic through the data's
            ' projection formula.
            If (prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic) Then 'Reading geodetic coordinates
                stFunc = Function(nqId, name, c)
                             Dim coord = New Coordinates.GeodeticCoord(c(0), c(1), c(2), Coordinates.GeodeticCoord.Unit.Degrees)
                             Return New Adjustment.Station(nqId, name, coord.Latitude(Coordinates.GeodeticCoord.Unit.Rad), coord.Longitude(Coordinates.GeodeticCoord.Unit.Rad), coord.EllipsoidHeight) 'Creating station object with geodetic coordinates
                         End Function
            Else 'Reading projected coordinates
                stFunc = Function(nqId, name, c)
                             Dim coord = New Coordinates.ProjectedCoord(c(0), c(1), c(2)).Convert(adjData.ProjectionFormula)
                             Return New Adjustment.Station(nqId, name, coord.Latitude(Coordinates.GeodeticCoord.Unit.Rad), coord.Longitude(Coordinates.GeodeticCoord.Unit.Rad), coord.EllipsoidHeight)
                         End Function
            End If
        ElseIf dimension = Adjustment.Dimension.Projected2D Then 'Adjustment of projected networks
            ' For projected adjustment, stored projected coordinates pass straight through and the
            ' third coordinate is dropped; stored geodetic coordinates are projected with height
            ' forced to 0, so only northing and easting survive.
            If (prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected) Then
                stFunc = Function(nqId, name, c) New Adjustment.Station(nqId, name, c(0), c(1))
            Else
                stFunc = Function(nqId, name, c)
                             Dim coord = New Coordinates.GeodeticCoord(c(0), c(1), 0, Coordinates.GeodeticCoord.Unit.Degrees).Convert(adjData.ProjectionFormula)
                             Return New Adjustment.Station(nqId, name, coord.Northing, coord.Easting)
                         End Function
            End If
        Else
            ' Reached for any dimension other than the three handled above, before any query runs.
            Throw New ArgumentNullException()
        End If
        ' Has no WHERE clause, so every station row is loaded, whether or not it is observed.
        cmd.CommandText = "SELECT ID,NAME,KNOWN,COORD1,COORD2,COORD3,GEOID_N FROM STATIONS;"
        Dim st As Adjustment.Station
        Dim dict = adjData.Stations
        ' Sequential index handed to each station, separate from the database ID. Rows with IDs 7,
        ' 3 and 12, read in that order, get indices 0, 1 and 2.
        Dim qId As Integer = 0
        ' Evaluated once, outside the loop, so every station row uses the same height rule.
        Dim heightIsEllipsoidal = prj.ProjectOptions.HeightMode = NetistOptions.HeightType.Ellipsoidal
        Using reader = cmd.ExecuteReader
            While reader.Read
                Dim id = CInt(reader("ID"))
                Dim name = CStr(reader("NAME"))
                Dim coords() As Double = {CDbl(reader("COORD1")), CDbl(reader("COORD2")), CDbl(reader("COORD3"))}
                ' When heights are not stored as ellipsoidal, the geoid value is added to make the
                ' third coordinate ellipsoidal. A stored 100.0 with GEOID_N 45.0 becomes 145.0.
                ' The projected-2D delegates ignore this coordinate.
                If Not (heightIsEllipsoidal) Then coords(2) += reader("GEOID_N")
                ' The station's geoid height is set after construction and in every height mode,
                ' not just when the geoid value was added.
                st = stFunc(qId, name, coords)
                st.GeoidHeight = CDbl(reader("GEOID_N"))
                ' Only KNOWN = 1 marks a control station; any other value, including 0, makes it a
                ' new station.
                If (CInt(reader("KNOWN")) = 1) Then
                    st.StationState = Adjustment.Station.State.Control
                Else
                    st.StationState = Adjustment.Station.State.NewStation
                End If
                ' Dictionary.Add throws on a repeated ID, so station IDs in STATIONS must be
                ' unique.
                dict.Add(id, st)
                qId += 1
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Reads a priori standard deviations for control stations only. The join limits rows to
    ''' stations loaded by GetStations, so the ID lookup always finds an entry.
    ''' </summary>
    Private Sub GetAprioriVariancesForStations(cmd As SQLiteCommand, adjData As Adjustment.Data)
        cmd.CommandText = "SELECT ST_ID,SD1,SD2,SD3 FROM ST_VARIANCE AS V JOIN STATIONS AS S ON V.ST_ID = S.ID WHERE S.KNOWN = 1;"
        Dim dict = adjData.Stations
        Using dr = cmd.ExecuteReader
            While dr.Read
                Dim id = CInt(dr("ST_ID"))
                Dim sd1 = CDbl(dr("SD1"))
                Dim sd2 = CDbl(dr("SD2"))
                Dim sd3 = CDbl(dr("SD3"))
                ' The three columns are passed in the order SD2, SD1, SD3.
                dict(id).FillAprioriSd(sd2, sd1, sd3)
            End While
        End Using
    End Sub

    ''' <summary>Gets GPS baselines observations.</summary>
    ''' <param name="cmd">SQL command</param>
    ''' <param name="data">Input data for adjustment.</param>
    ''' <returns>GPS baselines observations.</returns>
    Protected Sub GetGPSBaselinesObservations(cmd As SQLiteCommand, data As Adjustment.Data)
        ' Only rows with SELEC other than zero are used; the same filter applies in every
        ' observation query in this file.
        Dim readAllFromGPS As String = _
                "SELECT AT,TARGET,DX,DY,DZ,QXX,QXY,QXZ,QYY,QYZ,QZZ FROM OBS_GPS WHERE SELEC<>0;"
        Dim list As New List(Of Adjustment.GPSBaseline)
        cmd.CommandText = readAllFromGPS
        Dim at, target As Integer
        Using reader = cmd.ExecuteReader()
            While reader.Read
                With reader
                    at = CInt(.Item("AT"))
                    target = CInt(.Item("TARGET"))
                    Dim dx() As Double = {CDbl(.Item("DX")), CDbl(.Item("DY")), CDbl(.Item("DZ"))}
                    ' The six values are the upper triangle of the symmetric 3x3 baseline cofactor
                    ' matrix, in row order xx, xy, xz, yy, yz, zz.
                    Dim qxx() As Double = {CDbl(.Item("QXX")), CDbl(.Item("QXY")), CDbl(.Item("QXZ")),
                                           CDbl(.Item("QYY")), CDbl(.Item("QYZ")), CDbl(.Item("QZZ"))}
                    'full baseline
                    list.Add(New Adjustment.GPSBaseline(at, target, dx, qxx))
                End With
            End While
        End Using
        ' The observation group and its a priori variance are registered only when at least one
        ' baseline was read, so empty types never get a variance entry; every reader below follows
        ' the same rule.
        If (list.Count > 0) Then
            data.Observations.AddRange(list, Adjustment.Observation.Type.GpsBaseline)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.GpsBaseline, prj.ProjectOptions.AprioriVariances.GpsBaselineVariance)
        End If
    End Sub

    ''' <summary>Gets azimuth observations.</summary>
    ''' <param name="cmd">SQL command</param>
    ''' <param name="data">Input data for adjustment.</param>
    ''' <returns>Azimuth observations.</returns>
    Protected Sub GetAzimuthObservations(cmd As SQLiteCommand, data As Adjustment.Data)
        ' Unlike the other readers, this query also sets CommandType explicitly before running.
        Dim readAllFromAzim As String = "SELECT AT,TARGET,VALUE,SD FROM OBS_AZIM WHERE SELEC <> 0;"
        Dim list As New List(Of Adjustment.Azimuth)
        cmd.CommandText = readAllFromAzim
        cmd.CommandType = CommandType.Text
        Using reader = cmd.ExecuteReader
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                Dim value = CDbl(reader("VALUE"))
                Dim sd = CDbl(reader("SD"))
                list.Add(New Adjustment.Azimuth(at, target, value, sd))
            End While
        End Using
        If list.Count > 0 Then
            data.Observations.AddRange(list, Adjustment.Observation.Type.Azimuth)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.Azimuth, prj.ProjectOptions.AprioriVariances.AzimuthVariance)
        End If
    End Sub

    ''' <summary>Gets levelling observations.</summary>
    ''' <param name="cmd">SQL command</param>
    ''' <param name="data">Input data for adjustment.</param>
    ''' <returns>Height differences observations.</returns>
    Protected Sub GetLevellingObservations(cmd As SQLiteCommand, data As Adjustment.Data)
        Dim readAllFromLev As String = "SELECT AT,TARGET,VALUE,SD FROM OBS_LEV WHERE SELEC <> 0;"
        ' Both options are read once, before the loop, so every row is weighted the same way.
        Dim levWeightType As NetistOptions.LevellingWeightType = prj.ProjectOptions.UsedLevellingSdType
        Dim levSquaredAccuracy As Double = prj.ProjectOptions.LevellingAccuracy
        Dim list As New List(Of Adjustment.HeightDifference)
        cmd.CommandText = readAllFromLev
        cmd.CommandType = CommandType.Text
        Using reader = cmd.ExecuteReader
            While reader.Read
                Dim at = CInt(reader("AT"))
                ' The target is read as a string and converted to an integer only when the
                ' observation is created.
                Dim target = CStr(reader("TARGET"))
                Dim value = CDbl(reader("VALUE"))
                Dim sd = CDbl(reader("SD")) 'squared!!!
                ' Under length weighting, SD holds a value whose square root is scaled by the
                ' configured accuracy. A stored 4.0 with accuracy 2.0 gives sd = 2.0 * 2 = 4.0.
                ' Under any other weight type the stored value is used unchanged.
                If levWeightType = NetistOptions.LevellingWeightType.Length Then
                    sd = levSquaredAccuracy * Math.Sqrt(sd)
                End If
                list.Add(New Adjustment.HeightDifference(at, CInt(target), value, sd))
            End While
        End Using
        If (list.Count > 0) Then
            data.Observations.AddRange(list, Adjustment.Observation.Type.Levelling)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.Levelling, prj.ProjectOptions.AprioriVariances.LevellingVariance)
        End If
    End Sub

    ''' <summary>Gets 2D total station observations.</summary>
    ''' <param name="cmd">SQL command</param>
    ''' <param name="data">Input data for adjustment.</param>
    ''' <returns>Directions, horizontal angles and horizontal distances observations.</returns>
    Protected Sub Get2DTotalStationObservations(cmd As SQLiteCommand, data As Adjustment.Data)
        'Distance Snn
        Dim readFromSnn As String = _
                "SELECT AT,TARGET,DR_SET,DR_VALUE,DR_SD,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD FROM OBS_TS_DR " +
                "WHERE SELEC <> 0;"
        ' Both total-station tables feed the single distance list, so distances from direction
        ' rows and from angle rows form one observation group.
        Dim listDir As New List(Of Adjustment.Direction)
        Dim listDist As New List(Of Adjustment.HorizontalDistance)
        cmd.CommandText = readFromSnn
        Using reader = cmd.ExecuteReader()
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                ' The checks use column ordinals, so they depend on the SELECT column order: index
                ' 3 is DR_VALUE, 5 is DS_VALUE and 7 is ZA_VALUE. Reordering the query silently
                ' changes which fields are tested.
                If (Not reader.IsDBNull(3)) Then
                    listDir.Add(New Adjustment.Direction(at, target, CInt(reader("DR_SET")), CDbl(reader("DR_VALUE")), CDbl(reader("DR_SD"))))
                End If
                ' A slope distance with its zenith angle uses the constructor that takes the
                ' angle; without the angle, the shorter constructor is used. Rows without a slope
                ' distance add no distance, whatever the angle.
                If (Not reader.IsDBNull(5) AndAlso Not reader.IsDBNull(7)) Then 'if slope distance and zenith angle present
                    listDist.Add(New Adjustment.HorizontalDistance(at, target, CDbl(reader("DS_VALUE")), CDbl(reader("DS_SD")), CDbl(reader("ZA_VALUE")), CDbl(reader("ZA_SD")), data.Options.AverageScaleFactor))
                ElseIf (Not reader.IsDBNull(5)) Then 'if slope distance without zenith angle
                    listDist.Add(New Adjustment.HorizontalDistance(at, target, CDbl(reader("DS_VALUE")), CDbl(reader("DS_SD")), data.Options.AverageScaleFactor))
                End If
            End While
        End Using
        'Angle Ann
        Dim listAng As New List(Of Adjustment.HorizontalAngle)
        ' The query string variable is reused for the angle table. The ordinals keep the same
        ' meaning: 3 is HA_VALUE, 5 is DS_VALUE, 7 is ZA_VALUE.
        readFromSnn = "SELECT AT,TARGET,HA_BS,HA_VALUE,HA_SD,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD FROM OBS_TS_HA " +
                        "WHERE SELEC <> 0;"
        cmd.CommandText = readFromSnn
        Using reader = cmd.ExecuteReader
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                ' A row can add a horizontal angle, a distance, both, or neither, because each is
                ' checked on its own.
                If (Not reader.IsDBNull(3)) Then _
                    listAng.Add(New Adjustment.HorizontalAngle(at, target, CInt(reader("HA_BS")), CDbl(reader("HA_VALUE")), CDbl(reader("HA_SD"))))
                If (Not reader.IsDBNull(5) AndAlso Not reader.IsDBNull(7)) Then 'if slope distance and zenith angle present
                    listDist.Add(New Adjustment.HorizontalDistance(at, target, CDbl(reader("DS_VALUE")), CDbl(reader("DS_SD")), CDbl(reader("ZA_VALUE")), CDbl(reader("ZA_SD")), data.Options.AverageScaleFactor))
                ElseIf (Not reader.IsDBNull(5)) Then 'if slope distance without zenith angle
                    listDist.Add(New Adjustment.HorizontalDistance(at, target, CDbl(reader("DS_VALUE")), CDbl(reader("DS_SD")), data.Options.AverageScaleFactor))
                End If
            End While
        End Using
        ' Directions and horizontal distances share the group order and variance handling of the
        ' 3D reader, but here distances are horizontal rather than slope.
        If listDir.Count > 0 Then
            data.Observations.AddRange(listDir, Adjustment.Observation.Type.Direction)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.Direction, prj.ProjectOptions.AprioriVariances.DirectionVariance)
        End If
        ' Horizontal distances take the project's general DistanceVariance, the same value the 3D
        ' reader uses for slope distances.
        If listDist.Count > 0 Then
            data.Observations.AddRange(listDist, Adjustment.Observation.Type.HorizontalDistance)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.HorizontalDistance, prj.ProjectOptions.AprioriVariances.DistanceVariance)
        End If
        If listAng.Count > 0 Then
            data.Observations.AddRange(listAng, Adjustment.Observation.Type.HorizontalAngle)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.HorizontalAngle, prj.ProjectOptions.AprioriVariances.HorizontalAngleVariance)
        End If
    End Sub

    ''' <summary>Gets 3D total station observations.</summary>
    ''' <param name="cmd">SQL command</param>
    ''' <param name="data">Input data for adjustment.</param>
    ''' <returns>Directions, horizontal and zenith angles, slope distances observations.</returns>
    Protected Sub Get3DTotalStationObservations(cmd As SQLiteCommand, data As Adjustment.Data)
        ' Three SQL statements are sent in one command and read back as three result sets, in the
        ' order they are appended here.
        Dim query As New System.Text.StringBuilder
        query.AppendLine("SELECT AT,TARGET,DR_SET,DR_VALUE,DR_SD FROM OBS_TS_DR " +
                "WHERE SELEC <> 0 AND DR_VALUE NOT NULL;")
        query.AppendLine("SELECT AT,TARGET,HA_BS,HA_VALUE,HA_SD FROM OBS_TS_HA " +
                                 "WHERE SELEC <> 0 AND HA_VALUE NOT NULL;")
        ' The third result set merges distance and zenith rows from both total-station tables with
        ' UNION ALL, so duplicates are kept and both tables must list the same columns in the same
        ' order.
        query.Append("SELECT AT,TARGET,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,INST_H,TARG_H FROM OBS_TS_DR " +
                                "WHERE SELEC<>0 ")
        query.Append("UNION ALL SELECT AT,TARGET,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,INST_H,TARG_H FROM OBS_TS_HA " +
                                "WHERE SELEC<>0;")
        Dim listDir As New List(Of Adjustment.Direction)
        Dim listDist As New List(Of Adjustment.SlopeDistance)
        Dim listZA As New List(Of Adjustment.ZenithAngle)
        Dim listAng As New List(Of Adjustment.HorizontalAngle)
        cmd.CommandText = query.ToString
        ' The loops below must match the result sets in order: directions, then horizontal angles,
        ' then the merged distance and zenith rows, each advanced with NextResult.
        Using reader As SQLiteDataReader = cmd.ExecuteReader
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                ' No null check is needed here because the first query already drops rows with a
                ' null DR_VALUE; the angle query filters HA_VALUE the same way.
                listDir.Add(New Adjustment.Direction(at, target, CInt(reader("DR_SET")), CDbl(reader("DR_VALUE")), CDbl(reader("DR_SD"))))
            End While
            reader.NextResult()
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                listAng.Add(New Adjustment.HorizontalAngle(at, target, CInt(reader("HA_BS")), CDbl(reader("HA_VALUE")), CDbl(reader("HA_SD"))))
            End While
            reader.NextResult()
            ' Instrument and target heights are read for every merged row and given to both the
            ' slope distance and the zenith angle built from it.
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                Dim instH = CDbl(reader("INST_H"))
                Dim targH = CDbl(reader("TARG_H"))
                ' Index 2 is DS_VALUE and index 4 is ZA_VALUE in the merged query, so a row can
                ' add a slope distance, a zenith angle, both, or neither.
                If (Not reader.IsDBNull(2)) Then listDist.Add(New Adjustment.SlopeDistance(at, target, CDbl(reader("DS_VALUE")), CDbl(reader("DS_SD")), instH, targH))
                If (Not reader.IsDBNull(4)) Then listZA.Add(New Adjustment.ZenithAngle(at, target, CDbl(reader("ZA_VALUE")), CDbl(reader("ZA_SD")), instH, targH))
            End While
        End Using
        If listDir.Count > 0 Then
            data.Observations.AddRange(listDir, Adjustment.Observation.Type.Direction)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.Direction, prj.ProjectOptions.AprioriVariances.DirectionVariance)
        End If
        If listDist.Count > 0 Then
            data.Observations.AddRange(listDist, Adjustment.Observation.Type.SlopeDistance)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.SlopeDistance, prj.ProjectOptions.AprioriVariances.DistanceVariance)
        End If
        If listAng.Count > 0 Then
            data.Observations.AddRange(listAng, Adjustment.Observation.Type.HorizontalAngle)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.HorizontalAngle, prj.ProjectOptions.AprioriVariances.HorizontalAngleVariance)
        End If
        If listZA.Count > 0 Then
            data.Observations.AddRange(listZA, Adjustment.Observation.Type.ZenithAngle)
            data.Observations.AddAprioriVariance(Adjustment.Observation.Type.ZenithAngle, prj.ProjectOptions.AprioriVariances.ZenithAngleVariance)
        End If
    End Sub

    ''' <summary>Gets 1D total station observations.</summary>
    ''' <param name="cmd">SQL command</param>
    ''' <param name="data">Input data for adjustment.</param>
    ''' <returns>Height differences observations.</returns>
    Protected Sub Get1DTotalStationObservations(cmd As SQLiteCommand, data As Adjustment.Data)
        'HD - levelling
        Dim readAllFromHD As New System.Text.StringBuilder
        ' Both halves require a slope distance and a zenith angle, so each returned row has
        ' everything needed for one trigonometric height difference.
        readAllFromHD.Append("SELECT AT,TARGET,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,INST_H,TARG_H FROM OBS_TS_DR " + _
                             "WHERE SELEC <> 0 AND DS_VALUE NOT NULL AND ZA_VALUE NOT NULL")
        readAllFromHD.Append(" UNION ALL ")
        readAllFromHD.Append("SELECT AT,TARGET,DS_VALUE,DS_SD,ZA_VALUE,ZA_SD,INST_H,TARG_H FROM OBS_TS_HA " +
                             "WHERE SELEC <> 0 AND DS_VALUE NOT NULL AND ZA_VALUE NOT NULL;")
        Dim listDh As New List(Of Adjustment.HeightDifference)
        cmd.CommandText = readAllFromHD.ToString
        Using reader = cmd.ExecuteReader
            While reader.Read
                Dim at = CInt(reader("AT"))
                Dim target = CInt(reader("TARGET"))
                ' Uses the HeightDifference constructor that takes distance, zenith angle and
                ' instrument and target heights, not the levelling form with a single value and
                ' standard deviation.
                listDh.Add(New Adjustment.HeightDifference(at, target,
                                            CDbl(reader("DS_VALUE")), CDbl(reader("DS_SD")),
                                            CDbl(reader("ZA_VALUE")), CDbl(reader("ZA_SD")),
                                            CDbl(reader("INST_H")), CDbl(reader("TARG_H"))))
            End While
        End Using
        If listDh.Count > 0 Then
            data.Observations.AddRange(listDh, Adjustment.Observation.Type.TrigonometricLevelling)
        End If
    End Sub

#End Region

End Class
