' Base class for the projection definitions stored in the ellipsoid and projection XML files. It
' holds the name, the type tag, the false easting and northing, and the central parallel and
' meridian in degrees, and round-trips them through a Projection element. Subclasses supply the
' formula and the display name. The shared CreateXmlProjection methods act as the factory: they
' read the element's Type attribute and build the matching subclass, whose XElement constructor
' calls this one and then sets prType.
Namespace XmlNetistFiles
Public MustInherit Class XProjection

    ''' <summary>
    ''' Member names are written verbatim as the Type attribute and compared as strings when a file
    ''' is read, so renaming a member stops existing files from loading that type.
    ''' </summary>
    Public Enum [Type]
        TM
        SG
        LSP
        LDP
        AE
    End Enum


    Public MustOverride Function GetProjectionFormula(ellipsoid As Ellipsoid) As ProjectionFormulas.ProjectionFormula
    Public MustOverride ReadOnly Property ProjectionTypeString As String
    Public Property ProjectionName As String
        Get
            Return Me.name
        End Get
        Set(value As String)
            Me.name = value
        End Set
    End Property
    Public ReadOnly Property ProjectionType As [Type]
        Get
            Return Me.prType
        End Get
    End Property

    Public Property FalseEasting As Integer
        Get
            Return Me.FE
        End Get
        Set(value As Integer)
            Me.FE = value
        End Set
    End Property

    Public Property FalseNorthing As Integer
        Get
            Return Me.FN
        End Get
        Set(value As Integer)
            Me.FN = value
        End Set
    End Property

    Public Property CentralParallelDMS As String
        Get
            Return Degree.Deg2Dms(cp, 5)
        End Get
        Set(value As String)
            ' The latitude parses with a limit of 90 and the meridian below with 180; in both
            ' setters the parse result is ignored.
            Degree.TryParseDMS(value, 90, cp)
        End Set
    End Property

    Public Property CentralMeridianDMS As String
        Get
            Return Degree.Deg2Dms(cm, 5)
        End Get
        Set(value As String)
            Degree.TryParseDMS(value, 180, cm)
        End Set
    End Property


    Private name As String
    ''' <summary>
    ''' Set by each subclass constructor after the base constructor runs, because the XElement
    ''' constructor here never reads the Type attribute.
    ''' </summary>
    Protected prType As [Type]
    Protected FE As Integer
    Protected FN As Integer
    Protected cp As Double
    Protected cm As Double



    Public Shared Function CreateXmlProjection(name As String, projections As XmlFilesPE) As XProjection
        ' Searches built-in projections first, then custom ones, by exact name, and returns
        ' Nothing when there is no match.
        Dim e = projections.GetElement(name, XmlFilesPE.DataType.Projections, XmlFilesPE.BuildType.All)
        If e Is Nothing Then Return Nothing
        Return CreateXmlProjection(e)
    End Function


    Public Shared Function CreateXmlProjection(e As XElement) As XProjection
        Dim pr As XProjection = Nothing
        ' The match against the enum names is case-sensitive, and a type that matches none of them
        ' returns Nothing.
        Dim prType As String = e.Attribute("Type").Value
        If prType = XProjection.Type.TM.ToString() Then
            pr = New XTraverseMercator(e)
        ElseIf prType = XProjection.Type.SG.ToString() Then
            pr = New XStereographic(e)
        ElseIf prType = XProjection.Type.AE.ToString() Then
            pr = New XAzimuthalEquidistant(e)
        ElseIf prType = XProjection.Type.LSP.ToString() Then
            pr = New XLambertSingle(e)
        ElseIf prType = XProjection.Type.LDP.ToString() Then
            pr = New XLambertDouble(e)
        End If
        Return pr
    End Function


    Public Sub New()

    End Sub

    Public Sub New(x As XElement)
        name = x.Attribute("Name").Value
        ' CP and CM are parsed with the invariant culture; FE and FN rely on implicit string-to-number
        ' conversion. A missing element or non-numeric text throws, and FE and FN are Integer, so a
        ' fractional offset is rounded.
        cp = Double.Parse(x.Element("CP").Value, System.Globalization.CultureInfo.InvariantCulture)
        cm = Double.Parse(x.Element("CM").Value, System.Globalization.CultureInfo.InvariantCulture)
        FE = x.Element("FE").Value
        FN = x.Element("FN").Value
    End Sub

    Public Overridable Function CreateXml() As XElement
        Dim x As New XElement("Projection")
        ' Subclasses override this method, call it first, and then append their own children after
        ' FN.
        x.Add(New XAttribute("Type", prType.ToString()),
              New XAttribute("Name", name))
        x.Add(New XElement("CP", cp),
             New XElement("CM", cm),
             New XElement("FE", FE),
             New XElement("FN", FN))
        Return x
    End Function


End Class
End Namespace
