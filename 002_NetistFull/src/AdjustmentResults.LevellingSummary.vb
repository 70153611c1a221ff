' Builds an HTML summary report for a vertical (levelling) network adjustment and loads it into
' wb_summary. Its data comes from the adjustment result object _dataD and the project settings in
' _prj, so _dataD must already hold a finished adjustment before Summary1D runs. The report has
' these sections in order: project information, datum definition, general adjustment figures,
' statistical tests, observation groups, and GNSS model parameters. The Known Coordinates count
' and its redundancy sum are worked out once, midway through, and then used by both the general
' figures and the groups table. Two helper functions scan the per-observation t-test flags in
' resTtest to give the flagged count and the pass or fail verdict.
Imports MatLibO
Imports System.Text

Partial Class AdjustmentResults

#Region "Declarations"
    Inherits System.Windows.Forms.Form

#End Region


#Region "Summary Part 1D"

    ''' <summary>
    ''' Writes the whole report into one StringBuilder and hands it to the display control only at
    ''' the end, so a failure part way through leaves the earlier content showing.
    ''' </summary>
    Private Sub Summary1D()

        Dim MyBuilder As New System.Text.StringBuilder()
        ' OutlierCount becomes the number of rows in the Known Coordinates group, and MysumCv
        ' becomes that group's summed redundancy; both are set after the datum section and used by
        ' every later section.
        Dim OutlierCount As Integer
        Dim i As Integer
        Dim MysumCv As Double
        Dim GroupCount As Integer

        MyBuilder.Append("<!DOCTYPE html>")
        MyBuilder.Append("<html><body>")

        'Project Information
        MyBuilder.Append("<h2 style= text-align:center> Netist Adjustment Summary </h2>")
        MyBuilder.Append("<hr>")
        MyBuilder.Append("<table>")
        MyBuilder.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", _prj.ProjectName))
        MyBuilder.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", DateTime.Now.ToString()))
        MyBuilder.Append(String.Format("<tr><td>Network Type</td><td>{0}</td></tr>", "Vertical Network"))
        MyBuilder.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>", _prj.ProjectOptions.UsedEllipsoid.EllipsoidName.ToString))
        ' The projection name is shown only when the project uses projected coordinates; any other
        ' coordinate type prints "-".
        MyBuilder.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>", If(_prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected, _prj.ProjectOptions.UsedProjection.ProjectionName, "-")))
        MyBuilder.Append("</table>")

        'Datum definition
        MyBuilder.Append("<h3> Datum Definition </h3>")
        MyBuilder.Append("<table>")

        'Datum definition by free network or minimum constraints
        With _dataD
            ' Only four datum kinds are handled (freenetz, Desm1, Desm2, ParInner); any other
            ' residentdesm value writes no type or count rows, and the table stays empty here.
            If .residentdesm = netsDesm.freenetz Then

                MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Inner"))
                ' For inner constraints the scale flag decides the count: 2 when scale is set and
                ' 1 otherwise, so a network with scale reports two constraints.
                If .scale Then
                    MyBuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>", "2"))
                Else
                    MyBuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>", "1"))
                End If

            ElseIf .residentdesm = netsDesm.Desm1 Then

                Dim Allfixed As Boolean = False
                ' Allfixed becomes True as soon as any station has type festpunkt, so one
                ' festpunkt among several gewspunkt stations still gives "Fixed Coordinates"; the
                ' gewspunkt branch changes nothing.
                For i = 0 To .resunk - 1
                    If .resdesmtype(i) = typDesm.festpunkt Then
                        Allfixed = True
                    ElseIf .resdesmtype(i) = typDesm.gewspunkt Then

                    End If
                Next

                If Allfixed Then
                    MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Fixed Coordinates"))
                Else
                    MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Weighted Coordinates"))
                End If
                MyBuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>", 1))

            ElseIf .residentdesm = netsDesm.Desm2 Then

                Dim Fixed, Weighted As Boolean
                Fixed = False
                Weighted = False

                ' Scans every station and records whether each of the two constraint types appears
                ' at all; if neither appears, no type row is written but the count row still is.
                For i = 0 To .resunk - 1
                    If .resdesmtype(i) = typDesm.festpunkt Then
                        Fixed = True
                    ElseIf .resdesmtype(i) = typDesm.gewspunkt Then
                        Weighted = True
                    End If
                Next

                If Fixed And Weighted Then
                    MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Fixed+Weighted Coordinates"))

                ElseIf Fixed Then
                    MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Fixed Coordinates"))

                ElseIf Weighted Then
                    MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Weighted Coordinates"))
                End If
                ' Under Desm2 the constraint count is the length of resple, not a fixed number;
                ' the total-parameters row below uses the same value.
                MyBuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>", .resple.Length.ToString))

            ElseIf .residentdesm = netsDesm.ParInner Then
                MyBuilder.Append(String.Format("<tr><td>Type of constraints</td><td>{0}</td></tr>", "Partial Inner"))
                If .scale Then
                    MyBuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>", "2"))
                Else
                    MyBuilder.Append(String.Format("<tr><td>Number of constraints</td><td>{0}</td></tr>", "1"))
                End If

                ' Joins the resmereswt entries into one comma-separated string, for example "A, B,
                ' C", and adds the separator only once the builder already holds text.
                Dim SelectedPoints As New StringBuilder()
                For j = 0 To .resmereswt.Length - 1
                    If SelectedPoints.Length > 0 Then SelectedPoints.Append(", ")
                    SelectedPoints.Append(.resmereswt(j))
                Next
                MyBuilder.Append(String.Format("<tr><td>Selected Stations</td><td>{0}</td></tr>", SelectedPoints.ToString))

            End If

            ' A second pass over the datum kind lists the stations: Desm1 writes one table row per
            ' festpunkt or gewspunkt station, while Desm2 collects each type into a single
            ' comma-joined row.
            If .residentdesm = netsDesm.Desm1 Then

                For i = 0 To .resunk - 1
                    If .resdesmtype(i) = typDesm.festpunkt Then
                        MyBuilder.Append(String.Format("<tr><td>Fixed Stations</td><td>{0}</td></tr>", .respoints(i)))
                    ElseIf .resdesmtype(i) = typDesm.gewspunkt Then
                        MyBuilder.Append(String.Format("<tr><td>Weighted Stations</td><td>{0}</td></tr>", .respoints(i)))
                    End If

                Next

            ElseIf .residentdesm = netsDesm.Desm2 Then

                Dim FxdPts = New StringBuilder()
                Dim WtdPts = New StringBuilder()
                For i = 0 To .resunk - 1
                    If .resdesmtype(i) = typDesm.festpunkt Then
                        If FxdPts.Length > 0 Then FxdPts.Append(", ")
                        FxdPts.Append(.respoints(i))

                    ElseIf .resdesmtype(i) = typDesm.gewspunkt Then
                        If WtdPts.Length > 0 Then WtdPts.Append(", ")
                        WtdPts.Append(.respoints(i))
                    End If
                Next
                ' A row is written only when its list is not empty, so a Desm2 datum that uses
                ' only fixed stations shows no Weighted Stations row.
                If FxdPts.Length > 0 Then MyBuilder.Append(String.Format("<tr><td>Fixed Stations</td><td>{0}</td></tr>", FxdPts.ToString))
                If WtdPts.Length > 0 Then MyBuilder.Append(String.Format("<tr><td>Weighted Stations</td><td>{0}</td></tr>", WtdPts.ToString))

            End If

        End With

        MyBuilder.Append("</table>")

        ' Counts stations of type gewspunkt whose resw is not exactly 1.0E-06; this count is shown
        ' as the Known Coordinates group and added to the total observation count.
        OutlierCount = 0
        For i = 0 To _dataD.resunk - 1
            If (_dataD.resdesmtype(i) = typDesm.gewspunkt) And (_dataD.resw(i) <> 1.0E-06) Then
                OutlierCount = OutlierCount + 1
            End If
        Next

        ' Sums the first OutlierCount entries of resOrtho3 as the Known Coordinates redundancy, so
        ' resOrtho3 must hold at least that many entries; with no such stations the sum stays 0
        ' and adds nothing to the totals.
        MysumCv = 0
        For GroupCount = 0 To OutlierCount - 1
            MysumCv += _dataD.resOrtho3(GroupCount)
        Next

        'Adjustment General Information
        MyBuilder.Append("<h3> Adjustment General Information </h3>")
        MyBuilder.Append("<table>")
        MyBuilder.Append(String.Format("<tr><td>Number of stations</td><td>{0}</td></tr>", _dataD.resunk))
        MyBuilder.Append(String.Format("<tr><td>Number of observations</td><td>{0}</td></tr>", _dataD.respar))

        ' Auxiliary parameters exist only when there are GNSS levelling observations; the count
        ' follows the model: None 0, ScaleOnly 1, TiltsOnly 2, TiltsAndScale 3.
        If _dataD.respargps > 0 Then
            If _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.None Then
                MyBuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", 0))
            ElseIf _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.ScaleOnly Then
                MyBuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", 1))
            ElseIf _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                MyBuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", 2))
            ElseIf _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsAndScale Then
                MyBuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", 3))
            End If
        Else
            MyBuilder.Append(String.Format("<tr><td>Number of auxiliary parameters</td><td>{0}</td></tr>", 0))
        End If

        With _dataD

            ' Total parameters are respar minus resf plus the datum constraint count shown above;
            ' for example, respar 10, resf 7 and scale set give 10 - 7 + 2 = 5.
            If .residentdesm = netsDesm.freenetz Then
                If .scale Then
                    MyBuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", .respar - .resf + 2))
                Else
                    MyBuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", .respar - .resf + 1))
                End If

            ElseIf .residentdesm = netsDesm.Desm1 Then
                MyBuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", .respar - .resf + 1))

            ElseIf .residentdesm = netsDesm.Desm2 Then
                MyBuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", .respar - .resf + .resple.Length))

            ElseIf .residentdesm = netsDesm.ParInner Then
                If .scale Then
                    MyBuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", .respar - .resf + 2))
                Else
                    MyBuilder.Append(String.Format("<tr><td>Total number of parameters</td><td>{0}</td></tr>", .respar - .resf + 1))

                End If
            End If
        End With

        MyBuilder.Append(String.Format("<tr><td>Iterations</td><td>{0}</td></tr>", 0))
        ' watch is divided by 1000 so the value fits the seconds label; 2500 becomes 2.5.
        MyBuilder.Append(String.Format("<tr><td>Elapsed time (sec)</td><td>{0}</td></tr>", _dataD.watch / 1000))

        With _dataD
            ' The weighted sum combines the observation part resskap22 × resf with the Known
            ' Coordinates part MysumCv × resgrp2; for example, 1.2 × 7 + 0.5 × 2 = 9.4000. The
            ' same expression reappears in the Total row.
            MyBuilder.Append(String.Format("<tr><td>Weighted sum of squared errors</td><td>{0}</td></tr>", (.resskap22 * .resf + MysumCv * _dataD.resgrp2).ToString("0.0000")))
            MyBuilder.Append(String.Format("<tr><td>Degrees of freedom</td><td>{0}</td></tr>", .resf.ToString))
        End With

        If _prj.ProjectOptions.AdjustmentOptions.UseAposteriori Then
            MyBuilder.Append(String.Format("<tr><td>CV matrices re-scaled by a-posteriori variance factor</td><td>{0}</td></tr>", "Yes"))
        Else
            MyBuilder.Append(String.Format("<tr><td>CV matrices re-scaled by a-posteriori variance factor</td><td>{0}</td></tr>", "No"))
        End If
        MyBuilder.Append("</table>")


        'Statistical Tests
        MyBuilder.Append("<h3> Statistical Tests </h3>")
        MyBuilder.Append("<table>")
        ' Computed once before the branch so that both variance-factor variants report the same
        ' flagged count.
        Dim FlaggedCount As Integer = NumberOfOutliers()
        With _dataD
            ' With MultiplyAccFalse set, the a-priori factor comes from the project's
            ' LevellingAccuracy; otherwise it is printed as a fixed 1.0000. The a-posteriori value
            ' is resskap22 in both cases.
            If .MultiplyAccFalse Then

                MyBuilder.Append(String.Format("<tr><td>A-priori variance factor</td><td>{0}</td></tr>", _prj.ProjectOptions.LevellingAccuracy.ToString("0.0000")))
                MyBuilder.Append(String.Format("<tr><td>A-posteriori variance factor</td><td>{0}</td></tr>", (.resskap22).ToString("0.0000")))

                MyBuilder.Append("<br>")

                If _dataD.resFtest Then
                    MyBuilder.Append(String.Format("<tr><td><i>Global test (a= {1})</i></td><td>{0}</td></tr>", "<font color=Seagreen>Instrument Accuracy Passed</font>", _prj.ProjectOptions.AdjustmentOptions.FTestAlpha))
                    ' Prints the global test bounds as "left<middle<right" using statFLeft,
                    ' statFMiddle and statFRight, each to four decimals; the raw "<" signs are
                    ' written straight into the HTML text.
                    MyBuilder.Append(String.Format("<tr><td>{0}<{1}<{2}</td></tr>", _dataD.statFLeft.ToString("0.0000"), _dataD.statFMiddle.ToString("0.0000"), _dataD.statFRight.ToString("0.0000")))

                ElseIf Not _dataD.resFtest Then
                    MyBuilder.Append(String.Format("<tr><td><i>Global test (a= {1})</i></td><td>{0}</td></tr>", "<font color=Red>Instrument Accuracy Failed</font>", _prj.ProjectOptions.AdjustmentOptions.FTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>{0}<{1}<{2}</td></tr>", _dataD.statFLeft.ToString("0.0000"), _dataD.statFMiddle.ToString("0.0000"), _dataD.statFRight.ToString("0.0000")))

                End If

                ' TtestPassed is True exactly when FlaggedCount is 0, because both scan resTtest
                ' over the same respar entries for the value 1.
                If TtestPassed() Then
                    MyBuilder.Append(String.Format("<tr><td><i>Data Snooping (a={1})</i></td><td><font color=Seagreen>{0}</font></td></tr>", "Passed", _prj.ProjectOptions.AdjustmentOptions.TTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>Critical value (external normalized error) from Student's distribution:</td><td>{0}</td></tr>", _dataD.statExtError.ToString("0.0000")))
                    MyBuilder.Append(String.Format("<tr><td>Number of flagged observations:</td><td>{0}</td></tr>", FlaggedCount.ToString))

                Else
                    MyBuilder.Append(String.Format("<tr><td><i>Data Snooping (a={1})</i></td><td><font color=Red>{0}</font></td></tr>", "Failed", _prj.ProjectOptions.AdjustmentOptions.TTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>Critical value (external normalized error) from Student's distribution:</td><td>{0}</td></tr>", _dataD.statExtError.ToString("0.0000")))
                    MyBuilder.Append(String.Format("<tr><td>Number of flagged observations:</td><td>{0}</td></tr>", FlaggedCount.ToString))

                End If

            Else

                MyBuilder.Append(String.Format("<tr><td>A-priori variance factor</td><td>{0}</td></tr>", "1.0000"))
                MyBuilder.Append(String.Format("<tr><td>A-posteriori variance factor</td><td>{0}</td></tr>", (.resskap22).ToString("0.0000")))


                If .resFtest Then
                    MyBuilder.Append(String.Format("<tr><td><i>Global test (a= {1})</i></td><td>{0}</td></tr>", "<font color=Seagreen>Passed</font>", _prj.ProjectOptions.AdjustmentOptions.FTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>{0}<{1}<{2}</td></tr>", _dataD.statFLeft.ToString("0.0000"), _dataD.statFMiddle.ToString("0.0000"), _dataD.statFRight.ToString("0.0000")))

                Else
                    MyBuilder.Append(String.Format("<tr><td><i>Global test (a= {1})</i></td><td>{0}</td></tr>", "<font color=Red>Failed</font>", _prj.ProjectOptions.AdjustmentOptions.FTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>{0}<{1}<{2}</td></tr>", _dataD.statFLeft.ToString("0.0000"), _dataD.statFMiddle.ToString("0.0000"), _dataD.statFRight.ToString("0.0000")))

                End If
                If TtestPassed() Then
                    MyBuilder.Append(String.Format("<tr><td><i>Data Snooping (a={1})</i></td><td><font color=Seagreen>{0}</font></td></tr>", "Passed", _prj.ProjectOptions.AdjustmentOptions.TTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>Critical value (external normalized error) from Student's distribution: </td><td>{0}</td></tr>", _dataD.statExtError.ToString("0.0000")))
                    MyBuilder.Append(String.Format("<tr><td>Number of flagged observations: </td><td>{0}</td></tr>", FlaggedCount.ToString))

                Else
                    MyBuilder.Append(String.Format("<tr><td><i>Data Snooping (a={1})</i></td><td><font color=Red>{0}</font></td></tr>", "Failed", _prj.ProjectOptions.AdjustmentOptions.TTestAlpha))
                    MyBuilder.Append(String.Format("<tr><td>Critical value (external normalized error) from Student's distribution: </td><td>{0}</td></tr>", _dataD.statExtError.ToString("0.0000")))
                    MyBuilder.Append(String.Format("<tr><td>Number of flagged observations: </td><td>{0}</td></tr>", FlaggedCount.ToString))

                End If
            End If
        End With

        MyBuilder.Append("</table>")

        'Observation groups table
        MyBuilder.Append("<h3> Observation groups </h3>")
        ' The groups table writes a row only for groups with a positive count, but the Total row
        ' is always written; each group's weighted sum equals its variance component times its
        ' redundancy.
        MyBuilder.Append(String.Format("<table width={0} border={1}>", "70%", "1"))
        MyBuilder.Append("<tr>")
        MyBuilder.Append("<th>Type</th><th>Count</th><th>Weighted Sum of Squared Errors</th><th>Redundancy</th><th>Variance Component</th>")
        MyBuilder.Append("</tr>")
        MyBuilder.Append("<tr>")

        ' The Known Coordinates row uses MysumCv as redundancy and resgrp2 as variance component,
        ' so its weighted sum is their product; for example, 0.5 × 2.0 = 1.0.
        If (OutlierCount > 0) Then
            MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Known Coordinates"))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", OutlierCount.ToString))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (MysumCv * _dataD.resgrp2).ToString(mF)))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (MysumCv).ToString("0.00")))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.resgrp2.ToString("0.0000")))
            MyBuilder.Append("</tr>")
        End If

        If _dataD.respar1 > 0 Then
            Dim mysum1 As Double
            MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Spirit Levelling"))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.respar1.ToString))
            mysum1 = 0
            ' Spirit levelling observations take the first respar1 entries of resRedud, and their
            ' summed redundancy is scaled by resso1 to give the group's weighted sum.
            For i = 0 To _dataD.respar1 - 1
                mysum1 += _dataD.resRedud(i)
            Next
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resso1 * mysum1).ToString(mF)))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (mysum1).ToString("0.00")))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.resso1.ToString("0.0000")))
            MyBuilder.Append("</tr>")

        End If


        If _dataD.respartri > 0 Then
            Dim mysum2 As Double
            MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Trigonometric Levelling"))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.respartri.ToString))
            mysum2 = 0
            ' Trigonometric levelling takes the entries between the spirit and GNSS blocks; with
            ' respar1 4, respargps 2 and respar 9, indices 4 to 6 are summed.
            For i = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                mysum2 += _dataD.resRedud(i)
            Next
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resso2 * mysum2).ToString(mF)))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (mysum2).ToString("0.00")))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.resso2.ToString("0.0000")))
            MyBuilder.Append("</tr>")

        End If

        If _dataD.respargps > 0 Then
            Dim mysum3 As Double
            MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "GNSS Levelling"))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.respargps.ToString))
            mysum3 = 0
            ' GNSS observations are assumed to come last in resRedud; continuing the example above
            ' with respartri 3, indices 7 and 8 are summed.
            For i = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                mysum3 += _dataD.resRedud(i)
            Next
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resso3 * mysum3).ToString(mF)))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (mysum3).ToString("0.00")))
            MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", _dataD.resso3.ToString("0.0000")))
            MyBuilder.Append("</tr>")

        End If

        MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Total"))
        ' The total count adds the Known Coordinates rows to the observation count, and the total
        ' redundancy shown is resf.
        MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.respar + OutlierCount).ToString))
        MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resskap22 * _dataD.resf + MysumCv * _dataD.resgrp2).ToString("0.0000")))
        MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resf).ToString("0.00")))
        ' The total variance component is the total weighted sum divided by resf, for example 9.4
        ' / 7 = 1.3429; a resf of zero prints "-" so the division is never done.
        MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", If(_dataD.resf <> 0, ((_dataD.resskap22 * _dataD.resf + MysumCv * _dataD.resgrp2) / _dataD.resf).ToString("0.0000"), "-")))
        MyBuilder.Append("</tr>")
        MyBuilder.Append("</table>")

        ' The help-model table appears only when GNSS observations exist and a model other than
        ' None is selected, matching the auxiliary parameter count reported earlier.
        If _dataD.respargps > 0 Then
            If _prj.ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None Then


                'GNSS Help Model
                MyBuilder.Append("<h3> GNSS Help Model Parameters </h3>")
                MyBuilder.Append(String.Format("<table width={0} border={1}>", "50%", "1"))
                MyBuilder.Append("<tr>")
                MyBuilder.Append("<th>Parameter</th><th>Adjusted Value</th><th>Adjusted Sd</th>")
                MyBuilder.Append("</tr>")
                MyBuilder.Append("<tr>")

                If _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.ScaleOnly Then
                    MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Scale (ppm)"))
                    ' The scale value and its standard deviation, the square root of the first
                    ' diagonal element of Qyy, are multiplied by 1,000,000 to show ppm; 2.5E-06
                    ' prints as 2.5000.
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resGMODEL1 * 1000000).ToString("0.0000")))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (Math.Sqrt(_dataD.Qyy(0, 0)) * 1000000).ToString("0.0000")))
                    MyBuilder.Append("</tr>")

                ElseIf _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                    MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Tilt N/S (m/km)"))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resGMODEL1).ToString("0.000000")))
                    ' Tilt standard deviations are square roots of the Qyy diagonal with no unit
                    ' scaling; the tilts use Qyy(0,0) and Qyy(1,1), and under TiltsAndScale the
                    ' scale uses Qyy(2,2).
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (Math.Sqrt(_dataD.Qyy(0, 0))).ToString("0.0000")))
                    MyBuilder.Append("</tr>")

                    MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Tilt W/E (m/km)"))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resGMODEL2).ToString("0.000000")))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (Math.Sqrt(_dataD.Qyy(1, 1))).ToString("0.0000")))
                    MyBuilder.Append("</tr>")
                ElseIf _prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsAndScale Then
                    MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Tilt N/S (m/km)"))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resGMODEL1).ToString("0.000000")))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (Math.Sqrt(_dataD.Qyy(0, 0))).ToString("0.0000")))
                    MyBuilder.Append("</tr>")

                    MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Tilt W/E (m/km)"))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resGMODEL2).ToString("0.000000")))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (Math.Sqrt(_dataD.Qyy(1, 1))).ToString("0.0000")))
                    MyBuilder.Append("</tr>")

                    MyBuilder.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Scale (ppm)"))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (_dataD.resGMODEL3 * 1000000).ToString("0.0000")))
                    MyBuilder.Append(String.Format("<td style= text-align:center>{0}</td>", (Math.Sqrt(_dataD.Qyy(2, 2)) * 1000000).ToString("0.0000")))
                    MyBuilder.Append("</tr>")
                End If
                MyBuilder.Append("</table>")
            End If
        End If

        MyBuilder.Append("</body></html>")

        ' Assigning DocumentText replaces everything the control was showing with the newly built
        ' page.
        wb_summary.DocumentText = MyBuilder.ToString

    End Sub


    ''' <summary>
    ''' Counts the observations whose resTtest entry equals 1 across the first respar entries; with
    ''' respar 0 it returns 0.
    ''' </summary>
    Private Function NumberOfOutliers() As Integer
        Dim _Value As Integer = 0
        For ii = 0 To _dataD.respar - 1
            If _dataD.resTtest(ii) = 1 Then
                _Value += 1
            End If
        Next
        Return _Value

    End Function

    ''' <summary>
    ''' Returns False as soon as any of the first respar resTtest entries equals 1 and True
    ''' otherwise, including when respar is 0.
    ''' </summary>
    Private Function TtestPassed() As Boolean
        Dim _Value As Boolean = True

        For ii = 0 To _dataD.respar - 1
            If _dataD.resTtest(ii) = 1 Then
                _Value = False
                Exit For

            End If
        Next
        Return _Value

    End Function

#End Region

End Class
