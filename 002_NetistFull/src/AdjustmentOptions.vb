' Holds the settings for one adjustment run: an iteration limit and criterion, two Boolean flags,
' two test alphas, an ellipse confidence and a refraction coefficient. The parameterless
' constructor sets fixed defaults. The XML constructor reads an "Adjustment" element written by
' CreateXml and falls back to those same defaults when a number fails to parse. Copy duplicates
' every value.
Imports System.Globalization
Imports System.Xml.Linq

Public Class AdjustmentOptions
    Public Property MaxIterations As Integer
    Public Property IterationCriterion As Double
    Public Property UseAposteriori As Boolean
    Public Property FTestAlpha As Double
    Public Property TTestAlpha As Double
    Public Property EllipseConfidence As Double
    Public Property SolveGpsParameters As Boolean
    Public Property RefractionCoeff As Double

    Public Sub New()
        Me.MaxIterations = 3
        Me.IterationCriterion = 0.001
        Me.UseAposteriori = True
        Me.FTestAlpha = 0.05
        Me.TTestAlpha = 0.001
        Me.EllipseConfidence = 0.39
        Me.SolveGpsParameters = False
        Me.RefractionCoeff = 0.07
    End Sub
    ''' <summary>
    ''' Each value is looked up by child element name, so element order does not matter. A missing
    ''' element makes Element return Nothing, and reading .Value then throws NullReferenceException.
    ''' Text that merely fails to parse falls back to the default used in New().
    ''' </summary>
    Public Sub New(x As XElement)
        Dim iter As Integer
        If Integer.TryParse(x.Element("MaxIter").Value, iter) Then
            Me.MaxIterations = iter
        Else
            Me.MaxIterations = 3
        End If
        Dim crit As Double
        ' Invariant culture keeps the decimal point as the separator whatever the machine locale,
        ' matching the culture-independent text XElement writes for a Double in CreateXml.
        If Double.TryParse(x.Element("IterCrit").Value, NumberStyles.Float, CultureInfo.InvariantCulture, crit) Then
            Me.IterationCriterion = crit
        Else
            Me.IterationCriterion = 0.001
        End If
        ' Only the exact, case-sensitive text "True" gives True, because the 1 converts to Boolean
        ' True. Text such as "true" or "1" gives False.
        Me.UseAposteriori = If(x.Element("UseApost").Value = "True", 1, 0)
        ' crit is reused for every Double, and each TryParse overwrites it, so no earlier value
        ' carries over.
        If Double.TryParse(x.Element("FAlpha").Value, NumberStyles.Float, CultureInfo.InvariantCulture, crit) Then
            Me.FTestAlpha = crit
        Else
            Me.FTestAlpha = 0.05
        End If
        If Double.TryParse(x.Element("TAlpha").Value, NumberStyles.Float, CultureInfo.InvariantCulture, crit) Then
            Me.TTestAlpha = crit
        Else
            Me.TTestAlpha = 0.001
        End If
        If Double.TryParse(x.Element("EllipseConf").Value, NumberStyles.Float, CultureInfo.InvariantCulture, crit) Then
            Me.EllipseConfidence = crit
        Else
            Me.EllipseConfidence = 0.39
        End If
        Me.SolveGpsParameters = If(x.Element("SolveGpsPars").Value = "True", 1, 0)
        If Double.TryParse(x.Element("RefractionCoeff").Value, NumberStyles.Float, CultureInfo.InvariantCulture, crit) Then
            Me.RefractionCoeff = crit
        Else
            Me.RefractionCoeff = 0.07
        End If
    End Sub
    ''' <summary>
    ''' The element names match those read by New(x), so saving and reloading gives back the same
    ''' values. NetistOptions looks up the root name "Adjustment" when loading.
    ''' </summary>
    Function CreateXml() As XElement
        Dim xAdj As New XElement("Adjustment")
        xAdj.Add(New XElement("MaxIter", Me.MaxIterations), _
                 New XElement("IterCrit", Me.IterationCriterion), _
                 New XElement("UseApost", If(Me.UseAposteriori, "True", "False")), _
                 New XElement("FAlpha", Me.FTestAlpha), _
                 New XElement("TAlpha", Me.TTestAlpha), _
                 New XElement("EllipseConf", Me.EllipseConfidence), _
                 New XElement("SolveGpsPars", If(Me.SolveGpsParameters, "True", "False")), _
                 New XElement("RefractionCoeff", Me.RefractionCoeff))
        Return xAdj
    End Function
    ''' <summary>
    ''' All eight properties are value types, so the copy shares no state with this instance.
    ''' </summary>
    Function Copy() As AdjustmentOptions
        Return New AdjustmentOptions With {
            .MaxIterations = Me.MaxIterations,
            .IterationCriterion = Me.IterationCriterion,
            .UseAposteriori = Me.UseAposteriori,
            .FTestAlpha = Me.FTestAlpha,
            .TTestAlpha = Me.TTestAlpha,
            .EllipseConfidence = Me.EllipseConfidence,
            .SolveGpsParameters = Me.SolveGpsParameters,
            .RefractionCoeff = Me.RefractionCoeff
        }
    End Function
End Class
