Imports System.Globalization
Imports System.Xml.Linq

''' <summary>
''' A priori variances per observation group, stored under the "AprioriVar" element. After loading
''' from XML every value is positive.
''' </summary>
Public Class VarianceGroups
    ''' <summary>
    ''' The setters do not check the value, so the all-positive rule from the class summary holds
    ''' only until a caller assigns a property, and CreateXmlVariances writes whatever value is
    ''' stored.
    ''' </summary>
    Public Property DirectionVariance As Double
    Public Property HorizontalAngleVariance As Double
    Public Property DistanceVariance As Double
    Public Property ZenithAngleVariance As Double
    Public Property AzimuthVariance As Double
    Public Property GpsBaselineVariance As Double
    Public Property LevellingVariance As Double
    Public Property TrigonometricVariance As Double
    Public Property GpsLevellingVariance As Double

    ''' <summary>
    ''' Every group starts at 1, the same fallback TryParseVariance uses, so a default instance
    ''' matches one loaded from XML whose values are all invalid.
    ''' </summary>
    Public Sub New()
        Me.DirectionVariance = 1
        Me.HorizontalAngleVariance = 1
        Me.DistanceVariance = 1
        Me.ZenithAngleVariance = 1
        Me.AzimuthVariance = 1
        Me.GpsBaselineVariance = 1
        Me.LevellingVariance = 1
        Me.TrigonometricVariance = 1
        Me.GpsLevellingVariance = 1
    End Sub
    ''' <summary>
    ''' Each element must exist, or .Value throws.
    ''' </summary>
    Public Sub New(aprioriVar As XElement)
        With aprioriVar
            ' Each group is parsed on its own, so one bad value falls back to 1 without touching
            ' the others. VB passes a property ByRef by copy-in/copy-out, so the setter runs after
            ' TryParseVariance returns.
            TryParseVariance(.Element("DrVar").Value, Me.DirectionVariance)
            TryParseVariance(.Element("HaVar").Value, Me.HorizontalAngleVariance)
            TryParseVariance(.Element("DsVar").Value, Me.DistanceVariance)
            TryParseVariance(.Element("ZaVar").Value, Me.ZenithAngleVariance)
            TryParseVariance(.Element("AzimVar").Value, Me.AzimuthVariance)
            TryParseVariance(.Element("GpsVar").Value, Me.GpsBaselineVariance)
            TryParseVariance(.Element("LevVar").Value, Me.LevellingVariance)
            TryParseVariance(.Element("TriVar").Value, Me.TrigonometricVariance)
            TryParseVariance(.Element("GpsLevVar").Value, Me.GpsLevellingVariance)
        End With
    End Sub
    ''' <summary>
    ''' The element names match those read by the XML constructor, so the output can be loaded back.
    ''' XElement formats a Double with invariant XML rules, which the invariant-culture parse
    ''' accepts.
    ''' </summary>
    Function CreateXmlVariances() As XElement
        Dim xVars As New XElement("AprioriVar")
        xVars.Add(New XElement("DrVar", Me.DirectionVariance), _
                  New XElement("HaVar", Me.HorizontalAngleVariance), _
                  New XElement("DsVar", Me.DistanceVariance), _
                  New XElement("ZaVar", Me.ZenithAngleVariance), _
                  New XElement("AzimVar", Me.AzimuthVariance), _
                  New XElement("GpsVar", Me.GpsBaselineVariance), _
                  New XElement("LevVar", Me.LevellingVariance), _
                  New XElement("TriVar", Me.TrigonometricVariance), _
                  New XElement("GpsLevVar", Me.GpsLevellingVariance))
        Return xVars
    End Function
    ''' <summary>
    ''' Non-numeric, zero and negative values all become 1, the same as the parameterless default.
    ''' For example "0.25" stays 0.25, while "0" and "-2" give 1.
    ''' </summary>
    Private Sub TryParseVariance(value As String, ByRef variance As Double)
        Dim res As Double
        ' Float allows whitespace, a sign, a decimal point and an exponent, and AllowThousands
        ' accepts commas, so "1,500" gives 1500 and "2.5E-3" gives 0.0025. "NaN" parses, but NaN >
        ' 0 is False, so it becomes 1.
        If Double.TryParse(value, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, res) AndAlso res > 0 Then
            variance = res
        Else
            variance = 1
        End If
    End Sub
    ''' <summary>
    ''' Every field is a Double, so copying the values gives an independent instance.
    ''' </summary>
    Function Copy() As VarianceGroups
        ' The initializer runs the parameterless constructor first, so every group is 1 before it
        ' is overwritten. A property left out of this list would stay 1 instead of being copied.
        Return New VarianceGroups With {
            .DirectionVariance = Me.DirectionVariance,
            .HorizontalAngleVariance = Me.HorizontalAngleVariance,
            .DistanceVariance = Me.DistanceVariance,
            .ZenithAngleVariance = Me.ZenithAngleVariance,
            .AzimuthVariance = Me.AzimuthVariance,
            .GpsBaselineVariance = Me.GpsBaselineVariance,
            .LevellingVariance = Me.LevellingVariance,
            .TrigonometricVariance = Me.TrigonometricVariance,
            .GpsLevellingVariance = Me.GpsLevellingVariance
        }
    End Function
End Class
