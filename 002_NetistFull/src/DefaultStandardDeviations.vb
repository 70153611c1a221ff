''' <summary>
''' Holds one default standard deviation for each observation kind (directions, horizontal and
''' zenith angles, distances with a ppm part, azimuths, GNSS baselines, levelling) and moves them to
''' and from XML. The values come either from fixed numbers in the parameterless constructor or from
''' the children of a given element. CreateXmlDefaultSds writes the same child names that the
''' XElement constructor reads, so its output can be passed straight back in.
''' </summary>
Public Class DefaultStandardDeviations
    Public Property DirectionSd As Double
    Public Property HorizontalAngleSd As Double
    Public Property DistanceSd As Double
    Public Property DistancePpm As Double
    Public Property ZenithAngleSd As Double
    Public Property AzimuthSd As Double
    Public Property GpsBaselineSd As Double
    Public Property LevellingSd As Double

    Public Sub New()
        ' AzimuthSd is never set here, so it stays at 0. Every other standard deviation gets 0.001
        ' or 0.01, and the ppm term gets 1.
        Dim _Sd001 As Double = 0.001 'em 1'''
        Dim _Sd01 As Double = 0.01 'cm 1'''
        DirectionSd = _Sd001
        DistanceSd = _Sd01
        DistancePpm = 1
        ZenithAngleSd = _Sd001
        HorizontalAngleSd = _Sd001
        GpsBaselineSd = _Sd01
        LevellingSd = _Sd01
    End Sub
    ''' <summary>
    ''' Every child element must exist, or .Value throws. Text converts to Double in XML
    ''' invariant form.
    ''' </summary>
    Public Sub New(ByVal x As XElement)
        DirectionSd = System.Xml.XmlConvert.ToDouble(x.Element("DrSd").Value)
        HorizontalAngleSd = System.Xml.XmlConvert.ToDouble(x.Element("HaSd").Value)
        DistanceSd = System.Xml.XmlConvert.ToDouble(x.Element("DsSd").Value)
        DistancePpm = System.Xml.XmlConvert.ToDouble(x.Element("DsPpm").Value)
        ZenithAngleSd = System.Xml.XmlConvert.ToDouble(x.Element("ZaSd").Value)
        AzimuthSd = System.Xml.XmlConvert.ToDouble(x.Element("AzimSd").Value)
        GpsBaselineSd = System.Xml.XmlConvert.ToDouble(x.Element("GpsSd").Value)
        LevellingSd = System.Xml.XmlConvert.ToDouble(x.Element("LevSd").Value)
    End Sub
    ''' <summary>
    ''' The root is named DefaultSds, but the reading constructor never checks the root's name, only
    ''' its children.
    ''' </summary>
    Public Function CreateXmlDefaultSds() As XElement
        Dim x As New XElement("DefaultSds")
        x.Add(New XElement("DrSd", DirectionSd))
        x.Add(New XElement("HaSd", HorizontalAngleSd))
        x.Add(New XElement("DsSd", DistanceSd))
        x.Add(New XElement("DsPpm", DistancePpm))
        x.Add(New XElement("ZaSd", ZenithAngleSd))
        x.Add(New XElement("AzimSd", AzimuthSd))
        x.Add(New XElement("GpsSd", GpsBaselineSd))
        x.Add(New XElement("LevSd", LevellingSd))
        Return x
    End Function
End Class
