' Builds the read-only views of a finished network adjustment held in _geoProc: an HTML summary
' page, a stations list, absolute or relative error-ellipse tables, and the ellipse overlays drawn
' in the project's network view. Every method reads _geoProc.ProcessData, _geoProc.StatisticTester
' and the options in _prj, and writes only to the form's controls or to the network view.
' GetNumberOfOutliers is the only helper shared between them; ShowSummary calls it to decide
' whether data snooping passed. The two ellipse tables both add their own columns to lv_ellipses,
' so only one of them should fill a given list.
Imports System.Windows.Forms.DataVisualization.Charting


Partial Friend Class AdjustmentResults
	Inherits System.Windows.Forms.Form
	
	#Region "Private Members"
	#End Region
	
	#Region "Private Methods definitions"
	
	''' <summary>
	''' Assembles one HTML page in a StringBuilder, section by section: project header, datum
	''' definition, general counts, statistical tests, per-type observation groups and, when
	''' present, the GNSS transformation parameters. The page is handed to wb_summary once, at the
	''' very end, so no partial page is ever shown.
	''' </summary>
	Private Sub ShowSummary()
		'Define the append variable
		Dim _FTestSides As Double() = _geoProc.StatisticTester.ExtractingTests
		' The four test thresholds are read from fixed positions of the array returned by
		' ExtractingTests: slots 2 and 3 are the t critical values, and slots 0 and 1 are the two
		' F-test bounds.
		Dim _TtestCriticalValue As Double = _FTestSides(2)
		Dim _GpsTtestCriticalValue As Double = _FTestSides(3)
		Dim _FTestsmallerValue As Double = _FTestSides(0)
		Dim _FTestlargerValue As Double = _FTestSides(1)
		Dim _aposteriorivariance As Double = _geoProc.ProcessData.Observations.Stats.AposterioriVariance
		
		Dim htmlbuilder As New Text.StringBuilder 'The StringBuilder that constructs the html
		Dim _opt As NetistOptions = _prj.ProjectOptions 'The NetistOptions of the project
		Dim constrType As String
		
		Dim _adjData As Adjustment.Data = Me._geoProc.ProcessData
		
		
		htmlbuilder.Append("<!DOCTYPE html>")
		htmlbuilder.Append("<html><body>")
		htmlbuilder.Append("<style> table,tr </style>")
		htmlbuilder.Append("<h2 align=""center""> Netist Adjustment Summary </h2>")
		htmlbuilder.Append("<hr>")
		htmlbuilder.Append("<table>")
		htmlbuilder.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>",_prj.ProjectName))
		' The date cell uses the current time formatted with the current culture, not the time the
		' adjustment ran.
		htmlbuilder.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>",Date.Now))
		' Local3D, Geodetic and Horizontal are matched explicitly; any other project type is
		' reported as a vertical network.
		Select Case _prj.ProjectOptions.NetistProjectType
			Case NetistOptions.ProjectType.Geodetic
				htmlbuilder.Append(String.Format("<tr><td>Network Type</td><td>{0}</td></tr>","3D Geodetic Network"))
			Case NetistOptions.ProjectType.Local3D
				htmlbuilder.Append(String.Format("<tr><td>Network Type</td><td>{0}</td></tr>","3D Local Network"))
			Case NetistOptions.ProjectType.Horizontal
				htmlbuilder.Append(String.Format("<tr><td>Network Type</td><td>{0}</td></tr>","Horizontal Network"))
			Case Else
				htmlbuilder.Append(String.Format("<tr><td>Network Type</td><td>{0}</td></tr>","Vertical Network"))
		End Select
		htmlbuilder.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>",_opt.UsedEllipsoid.EllipsoidName))
		' The projection name is shown only when coordinates are projected; otherwise the cell
		' shows a dash.
		htmlbuilder.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>",If(_opt.UsedCoordinateType = NetistOptions.CoordinateType.Projected,_opt.UsedProjection.ProjectionName,"-")))
		htmlbuilder.Append("</table>")
		'Writing Datum Definition table
		htmlbuilder.Append("<h3> Datum Definition </h3>")
		htmlbuilder.Append("<table>")
		constrType = ""
		' Select Case on GetType compares exact types, so a subclass of these constraint classes
		' matches no case. Coordinate constraints with neither fixed nor weighted entries also
		' leave constrType as the empty string.
		Select Case _adjData.Constraints.GetType
			Case GetType(Adjustment.CoordinateConstraints)
					Dim constr As Adjustment.CoordinateConstraints = CType(_adjData.Constraints,Adjustment.CoordinateConstraints)
					If constr.FixedCoordinates.Count > 0 And constr.WeightedCoordinates.Count > 0 Then
						constrType = "Fixed+Weighted Coordinates"
					ElseIf constr.FixedCoordinates.Count > 0 Then
						constrType = "Fixed Coordinates"
					ElseIf constr.WeightedCoordinates.Count > 0 Then
						constrType = "Weighted Coordinates"
					End If
			Case GetType(Adjustment.InnerConstraints)
					constrType = "Inner"
			Case GetType(Adjustment.PartialInnerConstraints)
					constrType = "Partial Inner"
		End Select
		htmlbuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>",constrType))
		htmlbuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>",_adjData.Constraints.Count))
		'If coordinate constraints
		If TypeOf _adjData.Constraints Is Adjustment.CoordinateConstraints Then
			Dim constr As Adjustment.CoordinateConstraints = CType(_adjData.Constraints,Adjustment.CoordinateConstraints)
			'Print fixed points if exist
			If constr.FixedCoordinates.Count > 0 Then
				htmlbuilder.Append("<tr><td>Fixed Stations</td><td>")
				Dim stationsString As New Text.StringBuilder
				' Several coordinate constraints can resolve to the same station. Distinct keeps
				' each name once, and the length check inserts commas only between names.
				For Each stationName As String In constr.FixedCoordinates.Select(Function(c) c.AtStation(_adjData).Name).Distinct
					If stationsString.Length > 0 Then
						stationsString.Append(", ")
					End If
					stationsString.Append(stationName)
				Next
				htmlbuilder.Append(stationsString.ToString)
				htmlbuilder.Append("</td></tr>")
			End If
			'Print weighted points if exist
			If constr.WeightedCoordinates.Count > 0 Then
				htmlbuilder.Append("<tr><td>Weighted Stations</td><td>")
				Dim stationsString As New Text.StringBuilder
				For Each stationName As String In constr.WeightedCoordinates.Select(Function(c) c.AtStation(_adjData).Name).Distinct
					If stationsString.Length > 0 Then
						stationsString.Append(", ")
					End If
					stationsString.Append(stationName)
				Next
				htmlbuilder.Append(stationsString.ToString)
				htmlbuilder.Append("</td></tr>")
			End If
		ElseIf TypeOf _adjData.Constraints Is Adjustment.PartialInnerConstraints Then
			Dim constr As Adjustment.PartialInnerConstraints = CType(_adjData.Constraints,Adjustment.PartialInnerConstraints)
			htmlbuilder.Append("<tr><td>Selected Stations</td><td>")
			Dim stationsString As New Text.StringBuilder
			' Partial inner constraints list their selected stations directly, in collection
			' order, without removing duplicates.
			For Each _stat In constr.SelectedStations
				If stationsString.Length > 0 Then
					stationsString.Append(", ")
				End If
				stationsString.Append(_stat.Name)
			Next
			htmlbuilder.Append(stationsString.ToString)
			htmlbuilder.Append("</td></tr>")
		End If
		htmlbuilder.Append("</table>")
		
		'Adjustment General Information
		htmlbuilder.Append("<h3> Adjustment General Information </h3>")
		htmlbuilder.Append("<table>")
		htmlbuilder.Append(String.Format("<tr><td>Number of Stations</td><td>{0}</td></tr>",_adjData.Stations.Count))
		Dim terrestrialObservationsCount As Integer
		Dim includedGpsParameterSet As Boolean
		Dim gpsBaselineCount As Integer
		' One pass counts terrestrial observations and GNSS baselines. It also sets the flag for a
		' GNSS parameter set when at least one baseline exists and SolveGpsParameters is on.
		For Each obs In _adjData.Observations
			If obs.ObservationType <> Adjustment.Observation.Type.GpsBaseline Then
				terrestrialObservationsCount += 1
			End If
			If obs.ObservationType = Adjustment.Observation.Type.GpsBaseline And _opt.AdjustmentOptions.SolveGpsParameters Then
				includedGpsParameterSet = True
			End If
			If obs.ObservationType = Adjustment.Observation.Type.GpsBaseline Then
				gpsBaselineCount += 1
			End If
		Next
		' Each GNSS baseline counts three times here, so 10 terrestrial observations and 3 baselines are
		' reported as 19.
		htmlbuilder.Append(String.Format("<tr><td>Number of observations</td><td>{0}</td></tr>",terrestrialObservationsCount + 3*gpsBaselineCount))
		Dim _NumOfPar As Integer
		'Gps Parameter set included in the normal system as a set of nuissances
		If includedGpsParameterSet Then
			' The four extra auxiliary parameters are the scale and the three rotations printed at
			' the end of the page. For example, 5 direction sets plus baselines gives 9; in a
			' horizontal network of 10 stations the total is then 9 + 2×10 = 29.
			_NumOfPar = _adjData.NuissanceDirectionSets.Count + 4
			htmlbuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", _NumOfPar))
			' Only horizontal (2 unknowns per station) and geodetic (3 per station) projects get a
			' total-parameters row; other project types show only the auxiliary count.
			Select Case _prj.ProjectOptions.NetistProjectType
				Case NetistOptions.ProjectType.Horizontal
					htmlbuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", _NumOfPar + _adjData.Stations.Count*2))
				Case NetistOptions.ProjectType.Geodetic
					htmlbuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", _NumOfPar + _adjData.Stations.Count*3))
			End Select
			
		Else 'No "Gps Parameter set" included in the normal system
			_NumOfPar = _adjData.NuissanceDirectionSets.Count
			htmlbuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", _NumOfPar))
			Select Case _prj.ProjectOptions.NetistProjectType
				Case NetistOptions.ProjectType.Horizontal
					htmlbuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", _NumOfPar + _adjData.Stations.Count*2))
				Case NetistOptions.ProjectType.Geodetic
					htmlbuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", _NumOfPar + _adjData.Stations.Count*3))
			End Select
		End If
		htmlbuilder.Append(String.Format("<tr><td>Iterations</td><td>{0} (max {1})</td></tr>",_geoProc.Iterations,_opt.AdjustmentOptions.MaxIterations))
		' ElapsedSeconds is divided by 1000 before display, so the cell shows that value scaled
		' down by a thousand.
		htmlbuilder.Append(String.Format("<tr><td>Elapsed time (sec)</td><td>{0}</td></tr>",_geoProc.ElapsedSeconds/1000.0))
		Dim _gr As Adjustment.ObservationsCollection.GroupStats = _geoProc.ProcessData.Observations.Stats
		htmlbuilder.Append(String.Format("<tr><td>Weighted sum of squared errors</td><td>{0:0.0000}</td></tr>", _gr.LeastSquares))
		' Redundancy is a Double and is rounded to a whole number for display. For example, 12.4
		' is shown as 12.
		htmlbuilder.Append(String.Format("<tr><td>Degrees of freedom</td><td>{0}</td></tr>", Math.Round(_gr.Redundancy,0).ToString))
		' Setting _gr to Nothing only drops this local reference; it is assigned again a few lines
		' below.
		_gr = Nothing 'release of unneeded resources
		If _opt.AdjustmentOptions.UseAposteriori = True Then
			htmlbuilder.Append(String.Format("<tr><td>CV matrices re-scaled by a-posteriori variance factor</td><td>{0}</td></tr>", "Yes"))
		Else
			htmlbuilder.Append(String.Format("<tr><td>CV matrices re-scaled by a-posteriori variance factor</td><td>{0}</td></tr>", "False"))
		End If
		If _opt.NetistProjectType = NetistOptions.ProjectType.Horizontal Then
			' The average scale factor row appears only for horizontal projects.
			htmlbuilder.Append(String.Format("<tr><td>Applied average distance scale factor</td><td>{0}</td></tr>", _opt.AverageScaleFactor))
		End If
		htmlbuilder.Append("</table>")
		
		htmlbuilder.Append("<h3> Statistical Tests </h3>")
		htmlbuilder.Append("<table>")
		' The a-priori variance factor is a fixed text of 1.0000, not a value read from the
		' options.
		htmlbuilder.Append(String.Format("<tr><td>A-priori variance factor</td><td>{0}</td></tr>", "1.0000"))
		_gr = _geoProc.ProcessData.Observations.Stats
		htmlbuilder.Append(String.Format("<tr><td>A-posteriori variance factor</td><td>{0:0.0000}</td></tr>", _gr.AposterioriVariance))
		' VarianceFTest returns True when the a-posteriori variance passes the global test. That
		' result picks both the label and its colour.
		Dim globTest As Boolean = _geoProc.StatisticTester.VarianceFTest(_gr.AposterioriVariance)
		htmlbuilder.Append(String.Format("<tr><td><i>Global test (a= {2})</i></td><td><font color={1}>{0}</font></td></tr>", If(globTest,"Passed","Failed"), If(globTest, "Seagreen","Red"),_opt.AdjustmentOptions.FTestAlpha))
		htmlbuilder.Append(String.Format("<tr><td>{0}<{1}<{2}</td></tr>",_FTestlargerValue.ToString("0.0000"),_aposteriorivariance.ToString("0.0000"),_FTestsmallerValue.ToString("0.0000")))
		' The outlier count decides the data-snooping verdict. Both branches print the same
		' critical values; they differ only in the Passed or Failed label and the flagged count.
		Dim numOfOutliers As Integer = GetNumberOfOutliers()
		If numOfOutliers > 0 Then
			htmlbuilder.Append(String.Format("<tr><td><i>Data Snooping (a={1})</i></td><td><font color=Red>{0}</font></td></tr>","Failed", _prj.ProjectOptions.AdjustmentOptions.TTestAlpha))
			htmlbuilder.Append(String.Format("<tr><td>Critical value for terrestrial observations (external normalized error) from Student's distribution:</td><td>{0}</td></tr>",_TtestCriticalValue.ToString("0.0000")))
			' The GNSS critical value is listed only for Geodetic3D adjustments.
			If _geoProc.Dimension = Adjustment.Dimension.Geodetic3D Then
				htmlbuilder.Append(String.Format("<tr><td>Critical value for GNSS baselines (external normalized error) from Student's distribution:</td><td>{0}</td></tr>",_GpsTtestCriticalValue.ToString("0.0000")))
			End If
			htmlbuilder.Append(String.Format("<tr><td>Number of flagged observations:</td><td>{0}</td></tr>", numOfOutliers.ToString))
		Else
			htmlbuilder.Append(String.Format("<tr><td><i>Data Snooping (a={1})</i></td><td><font color=Seagreen>{0}</font></td></tr>","Passed",_prj.ProjectOptions.AdjustmentOptions.TTestAlpha))
			htmlbuilder.Append(String.Format("<tr><td>Critical value for terrestrial observations (external normalized error) from Student's distribution:</td><td>{0}</td></tr>",_TtestCriticalValue.ToString("0.0000")))
			If _geoProc.Dimension = Adjustment.Dimension.Geodetic3D Then
				htmlbuilder.Append(String.Format("<tr><td>Critical value for GNSS baselines (external normalized error) from Student's distribution:</td><td>{0}</td></tr>",_GpsTtestCriticalValue.ToString("0.0000")))
			End If
			htmlbuilder.Append(String.Format("<tr><td>Number of flagged observations:</td><td>{0}</td></tr>",0))
		End If
		
		_gr = Nothing 'release of unneeded resources
		htmlbuilder.Append("</table>")
		
		'Write a table with observations groups
		htmlbuilder.Append("<h3> Observation groups </h3>")
		'Get the number of observations grouped by type
		htmlbuilder.Append(String.Format("<table width={0} border={1}>","70%","1"))
		Dim _obscoll As Adjustment.ObservationsCollection = _geoProc.ProcessData.Observations
		htmlbuilder.Append("<tr>")
		htmlbuilder.Append("<th>Type</th><th>Count</th><th>Weighted Sum of Squared Errors</th><th>Redundancy</th><th>Variance Component</th>")
		htmlbuilder.Append("</tr>")
		' One row is written per observation type in ContainedTypes, each using that type's own
		' group statistics. The Total row below uses the statistics of the whole collection.
		For Each _type As Adjustment.Observation.Type In _obscoll.ContainedTypes.Keys
			htmlbuilder.Append("<tr>")
			htmlbuilder.Append(String.Format("<td><i>{0}</i></td>", Adjustment.Observation.GetObsTypeDescription(_type)))
			htmlbuilder.Append(String.Format("<td>{0}</td>", _obscoll.Stats(_type).ObsCount))
			htmlbuilder.Append(String.Format("<td>{0:0.0000}</td>", _obscoll.Stats(_type).LeastSquares))
			htmlbuilder.Append(String.Format("<td>{0:0.0000}</td>", _obscoll.Stats(_type).Redundancy))
			htmlbuilder.Append(String.Format("<td>{0:0.0000}</td>", _obscoll.Stats(_type).AposterioriVariance))
			htmlbuilder.Append("</tr>")
			
		Next
		Dim _gr2 As Adjustment.ObservationsCollection.GroupStats = _obscoll.Stats
		htmlbuilder.Append("<tr>")
		htmlbuilder.Append(String.Format("<td><i>{0}</i></td>","Total"))
		htmlbuilder.Append(String.Format("<td>{0}</td>", _gr2.ObsCount))
		htmlbuilder.Append(String.Format("<td>{0:0.0000}</td>", _gr2.LeastSquares))
		htmlbuilder.Append(String.Format("<td>{0:0.0000}</td>", _gr2.Redundancy))
		htmlbuilder.Append(String.Format("<td>{0:0.0000}</td>", _gr2.AposterioriVariance))
		htmlbuilder.Append("</tr>")
		_gr2 = Nothing
		htmlbuilder.Append("</table>")
		'Display Gps parameters
		If _adjData.NuissanceGPSParameters IsNot Nothing Then
			htmlbuilder.Append("<h3> GNSS Baseline Transformation Parameters </h3>")
			Dim _gpst As Adjustment.GPSParameters = _adjData.NuissanceGPSParameters
			htmlbuilder.Append(String.Format("<table width={0}>", "25%"))
			' CenterOfNetwork is in radians. Dividing by Degree.Deg2Rad gives degrees, which
			' Deg2Dms turns into degrees-minutes-seconds with 3 decimals.
			htmlbuilder.Append(String.Format("<tr><td>{0}</td><td>{1}</td></tr>","Barycentric Latitude",Degree.Deg2Dms(_gpst.CenterOfNetwork(0)/Degree.Deg2Rad, 3)))
			htmlbuilder.Append(String.Format("<tr><td>{0}</td><td>{1}</td></tr>","Barycentric Longitude",Degree.Deg2Dms(_gpst.CenterOfNetwork(1)/Degree.Deg2Rad, 3)))
			htmlbuilder.Append("</table>")
			htmlbuilder.Append(String.Format("<table width={0} border={1}>","50%","1"))
			htmlbuilder.Append("<tr><th>Parameter</th><th>Adjusted Value</th><th>Sd</th></tr>")
			htmlbuilder.Append(String.Format("<tr><td>{0}</td><td>{1:0.000}</td><td>{2:0.000}</td></tr>", "Scale Factor (ppm)", _gpst.LocalScale, _gpst.StandardDevScale))
			' The rotation arrays are read as index 1 for the East axis, 0 for North and 2 for Up;
			' the rows follow that mapping, not the array order.
			htmlbuilder.Append(String.Format("<tr><td>{0}</td><td>{1:0.000}</td><td>{2:0.000}</td></tr>", "Rotation East Axis (arcsec)", _gpst.LocalRotation(1), _gpst.StandardDevRotation(1)))
			htmlbuilder.Append(String.Format("<tr><td>{0}</td><td>{1:0.000}</td><td>{2:0.000}</td></tr>", "Rotation North Axis (arcsec)", _gpst.LocalRotation(0), _gpst.StandardDevRotation(0)))
			htmlbuilder.Append(String.Format("<tr><td>{0}</td><td>{1:0.000}</td><td>{2:0.000}</td></tr>", "Rotation Up Axis (arcsec)", _gpst.LocalRotation(2), _gpst.StandardDevRotation(2)))
			htmlbuilder.Append("</table>")
			_gpst = Nothing
		End If
		htmlbuilder.Append("</body></html>")
		' Setting DocumentText makes the browser control render the finished HTML.
		wb_summary.DocumentText = htmlbuilder.ToString
	End Sub
	
	''' <summary>
	''' Compares the normalized errors of each observation with the critical value of the data snooping test.
	''' </summary>
	Private Function GetNumberOfOutliers() As Integer
		' Counts observations whose external normalized error fails the matching snooping test.
		' Baselines go to GpsBaselineSnooping, terrestrial observations go to
		' SingleObservationSnooping, and any other observation kind is skipped.
		Dim nOutliers As Integer = 0
		Dim stTests As Adjustment.StatisticTests = _geoProc.StatisticTester
		Dim gr As Adjustment.ObservationsCollection.GroupStats = _geoProc.ProcessData.Observations.Stats
		Dim aposvar As Double = gr.AposterioriVariance
		' The overall redundancy is rounded to an integer before being passed as degrees of
		' freedom. For example, 12.6 becomes 13.
		Dim aposred As Double = gr.Redundancy
		For Each _obs In _geoProc.ProcessData.Observations
			If _obs.ObservationType = Adjustment.Observation.Type.GpsBaseline Then
				Dim _gpsobs As Adjustment.GPSBaseline = CType(_obs,Adjustment.GPSBaseline)
				Dim extNE As Double = _gpsobs.ExternalNormError(aposvar, CInt(System.Math.Round(aposred)))
				' A NaN normalized error is neither tested nor counted, so such an observation
				' never counts as an outlier.
				If Not Double.IsNaN(extNE) Then
					' The snooping test returns True on a pass, so only a False result adds to the
					' count.
					If Not stTests.GpsBaselineSnooping(extNE) Then
						nOutliers += 1
					End If
				End If
			ElseIf TypeOf _obs Is Adjustment.TerrestrialObservation Then
				Dim obs As Adjustment.TerrestrialObservation = CType(_obs,Adjustment.TerrestrialObservation)
				Dim extNE As Double = obs.ExternalNormError(aposvar, CInt(System.Math.Round(aposred)))
				If Not Double.IsNaN(extNE) Then
					If Not stTests.SingleObservationSnooping(extNE) Then
						nOutliers += 1
					End If
				End If
			End If
		Next
		Return nOutliers
	End Function
	
	Private Sub ShowStations()
		' BeginUpdate suspends repainting while columns are changed and rows are added; the
		' matching EndUpdate comes at the end of the method.
		lv_stations.BeginUpdate()
		Dim dispUnit As NetistOptions.CoordinateType = _prj.ProjectOptions.UsedCoordinateType
		Dim stDim As Adjustment.Dimension = _geoProc.Dimension
		Dim isOrthom As Boolean = _geoProc.ProcessData.Options.HeightMode = NetistOptions.HeightType.Orthometric
		
		Dim projMethod As ProjectionFormulas.ProjectionFormula = _geoProc.ProcessData.ProjectionFormula
		'Remove columns if not needed
		
		If stDim = Adjustment.Dimension.Projected2D Or stDim = Adjustment.Dimension.Geodetic2D Then
			'2D network
			'Remove coord3 colums condtionally
			lv_stations.Columns.Remove(lv_stations_coord3)
			lv_stations_coord3.Dispose()
			'Remove sdh column condtionally
			lv_stations.Columns.Remove(lv_stations_SdU)
			lv_stations_SdU.Dispose()
		ElseIf stDim = Adjustment.Dimension.Geodetic3D Then
			' In 3D the height column title follows the height mode, matching the geoid correction
			' applied in the rows below.
			lv_stations_coord3.Text = If(isOrthom, "Orthometric Height (m)","Ellipsoidal Height (m)")
		End If
		'Change first column title conditionally
		Select Case dispUnit
			Case NetistOptions.CoordinateType.Geodetic
				lv_stations_coord1.Text = "Latitude (dms)"
				lv_stations_coord2.Text = "Longitude (dms)"
			Case NetistOptions.CoordinateType.Projected
				lv_stations_coord1.Text = "Easting/X (m)"
				lv_stations_coord2.Text = "Northing/Y (m)"
		End Select
		Dim itm As ListViewItem'To be used in adding an item in the listview of the stations table
		
		'GEODETIC-GEODETIC
		If stDim = Adjustment.Dimension.Geodetic3D And dispUnit = NetistOptions.CoordinateType.Geodetic Then
			For Each _stat As Adjustment.Station In _geoProc.ProcessData.Stations.Values
				itm = New ListViewItem(_stat.Name)
				' Station coordinates are in radians and are turned into degrees before Deg2Dms,
				' with 5 decimals. Orthometric height is ellipsoidal height minus geoid height;
				' for example, 150.000 with a geoid height of 40.000 shows 110.000. The three
				' trailing empty strings fill the remaining columns.
				itm.SubItems.AddRange(New String(){	Degree.Deg2Dms((_stat.Coordinates(0)/Degree.Deg2Rad),5),
				                      				Degree.Deg2Dms((_stat.Coordinates(1)/Degree.Deg2Rad),5),
				                      				If(isOrthom = False, _stat.Coordinates(2).ToString(mF), (_stat.Coordinates(2) - _stat.GeoidHeight).ToString(mF)),
				                      				"","",""})
				lv_stations.Items.Add(itm)
			Next
		
		'GEODETIC-PROJECTED
		ElseIf stDim = Adjustment.Dimension.Geodetic3D And dispUnit = NetistOptions.CoordinateType.Projected Then
			For Each _stat As Adjustment.Station In _geoProc.ProcessData.Stations.Values
				' Each station's radian coordinates are projected with the adjustment's projection
				' formula. The ellipsoidal height is carried through unchanged, and the geoid
				' correction is applied afterwards.
				Dim projCoord As Coordinates.ProjectedCoord = New Coordinates.GeodeticCoord(_stat.Coordinates(0),
				                                                                            _stat.Coordinates(1), _
				                                                                            _stat.Coordinates(2),
				                                                                            Coordinates.GeodeticCoord.Unit.Rad).Convert(_geoProc.ProcessData.ProjectionFormula)
				itm = New ListViewItem(_stat.Name)
				itm.SubItems.AddRange(New String(){projCoord.Easting.ToString(mF),projCoord.Northing.ToString(mF),
				                      				If(isOrthom = False, projCoord.EllipsoidHeight.ToString(mF), (projCoord.EllipsoidHeight - _stat.GeoidHeight).ToString(mF)),
				                      				"","",""})
				lv_stations.Items.Add(itm)
			Next
		'PROJECTED-GEODETIC
		ElseIf stDim = Adjustment.Dimension.Projected2D And dispUnit = NetistOptions.CoordinateType.Geodetic Then
			For Each _stat As Adjustment.Station In _geoProc.ProcessData.Stations.Values
				itm = New ListViewItem(_stat.Name)
				' In 2D the station has no height, so 0 is passed when turning projected
				' coordinates back into geodetic ones. Only latitude and longitude are shown,
				' followed by two empty cells.
				Dim geCoord As Coordinates.GeodeticCoord = New Coordinates.ProjectedCoord(_stat.Coordinates(0),
				                                                                          _stat.Coordinates(1),
				                                                                          0.000).Convert(_geoProc.ProcessData.ProjectionFormula)
				itm.SubItems.AddRange(New String(){	Degree.Deg2Dms(geCoord.Latitude(Coordinates.GeodeticCoord.Unit.Degrees),5),
				                      				Degree.Deg2Dms(geCoord.Longitude(Coordinates.GeodeticCoord.Unit.Degrees),5),
				                      				"",""})
				lv_stations.Items.Add(itm)
			Next
		'PROJECTED-PROJECTED
		ElseIf _geoProc.Dimension = Adjustment.Dimension.Projected2D And dispUnit = NetistOptions.CoordinateType.Projected Then
			For Each _stat As Adjustment.Station In _geoProc.ProcessData.Stations.Values
				itm = New ListViewItem(_stat.Name)
				' Coordinate index 1 goes into the first column and index 0 into the second, the
				' reverse of the index order.
				itm.SubItems.AddRange(New String(){_stat.Coordinates(1).ToString(mF),_stat.Coordinates(0).ToString(mF),
				                      "",""})
				lv_stations.Items.Add(itm)
			Next
		End If
		' HeaderSize sizes each column to fit its header text.
		lv_stations.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
		lv_stations.EndUpdate()
	End Sub
	
	Private Sub ShowAbsoluteEllipses()
		' Adds the columns on every call. Calling this twice, or after ShowRelativeEllipses,
		' leaves duplicate columns unless lv_ellipses is cleared first.
		lv_ellipses.Columns.Add("Station Name")
		lv_ellipses.Columns.Add("Semi-major Axis (m)")
		lv_ellipses.Columns.Add("Semi-minor Axis (m)")
		lv_ellipses.Columns.Add("Azimuth (gon)")
		' The confidence column only labels the level, for example 0.95 gives "(Confidence Level
		' 95 %)". Rows fill just the first four columns.
		lv_ellipses.Columns.Add(String.Format("(Confidence Level {0} %)", _geoProc.ProcessData.Options.AdjustmentOptions.EllipseConfidence*100))
		Dim itm As ListViewItem 'A table item to be added to the listview
		' The factor is 200/π; for example, an azimuth of π/2 radians is shown as 100 gon.
		Dim ro2gon As Double = 63.66197723675813 'radians to gon
		For Each _stat As Adjustment.Station In _geoProc.ProcessData.Stations.Values
			itm = New ListViewItem(_stat.Name)
			' Each station's own error ellipse gives the axes, formatted with mF, and the azimuth,
			' converted to gon and formatted with gF.
			itm.SubItems.AddRange(New String(){	_stat.Ellipse.SemiA.ToString(mF),
			                      				_stat.Ellipse.SemiB.ToString(mF),
			                      				(ro2gon*_stat.Ellipse.Azimuth).ToString(gF)})
			lv_ellipses.Items.Add(itm)
		Next
	End Sub
	
	Private Sub ShowRelativeEllipses()
		lv_ellipses.Columns.Add("From Station")
		lv_ellipses.Columns.Add("To Station")
		lv_ellipses.Columns.Add("Semi-major Axis (m)")
		lv_ellipses.Columns.Add("Semi-minor Axis (m)")
		lv_ellipses.Columns.Add("Azimuth (gon)")
		' Unlike the absolute table, this header has no parentheses.
		lv_ellipses.Columns.Add(String.Format("Confidence Level {0} %", _geoProc.ProcessData.Options.AdjustmentOptions.EllipseConfidence*100))
		Dim itm As ListViewItem 'A table item to be added to the listview
		Dim ro2gon As Double = 63.66197723675813 'radians to gon
		Dim _adjdata As Adjustment.Data = _geoProc.ProcessData
		For Each _rel As Adjustment.RelativeEllipse In _geoProc.ProcessData.RelativeEllipses
			' Relative ellipses hold station references that are resolved through the adjustment
			' data to get the names. The axes come from the ia member.
			itm = New ListViewItem(_rel.FromStation(_adjdata).Name)
			itm.SubItems.AddRange(New String(){	_rel.ToStation(_adjdata).Name,
			                      				_rel.ia.SemiA.ToString(mF),
			                      				_rel.ia.SemiB.ToString(mF),
			                      				(ro2gon*_rel.ia.Azimuth).ToString(gF)})
			lv_ellipses.Items.Add(itm)
		Next
    End Sub
	
	#End Region

	
	''' <summary>
	''' Attaches a drawable ellipse to each station point and each relative ellipse to the
	''' observation lines. It then sets a global drawing scale from the mean semi-major axis and
	''' repaints the network view. _prj must be a GeoProject for the casts to succeed.
	''' </summary>
	Private Sub ImportEllipsesInNetview()
		
		Dim Dist As Single
		Dim _points As Dictionary(Of Integer,StationView) = CType(_prj,GeoProject).NetView.StationPoints
		Dim _lines As ConnectionLineCollection = CType(_prj,GeoProject).NetView.ObservationLines
		Try
            For Each stidEllipse As Collections.Generic.KeyValuePair(Of Integer, Adjustment.Station) In _geoProc.ProcessData.Stations
                Dim _ellipse As Adjustment.Ellipse = stidEllipse.Value.Ellipse 'get the eellipse of the station
                ' Station ids are used as keys into StationPoints, so every adjusted station must
                ' have a point in the view.
                _points(stidEllipse.Key).AbsoluteEllipse = _ellipse.ConstructEllipseView()
                Dist = CSng(Dist + _ellipse.SemiA)
            Next
			' The sum of semi-major axes is divided by the number of view points, not by the
			' number of stations. For example, axes of 0.02 m and 0.04 m with two points give
			' 0.03.
			Dist /= _points.Count
            For Each relEllipse As Adjustment.RelativeEllipse In _geoProc.ProcessData.RelativeEllipses
                _lines.AddRelativeEllipse(relEllipse.FromStationId, relEllipse.ToStationId, relEllipse.ia.ConstructEllipseView)
            Next
		Catch ex As OverflowException
			' On an OverflowException the method returns early, so the scaler is not updated and
			' the view is not repainted.
			Return
		End Try
		' The scaler maps the mean semi-major axis to 0.01. For example, a mean of 0.03 m gives a
		' scaler of about 0.333.
		NetViewOptions.EllipseScaler = CSng(0.01 / Dist)
		CType(_prj,GeoProject).NetView.Invalidate()
	End Sub
	
End Class
