' Defines the Lambert conic projection with two standard parallels. Besides the base fields it
' keeps both parallels in degrees and reads them from SP1 and SP2. CreateXml appends them after
' the base children, and GetProjectionFormula passes them to the conic formula ahead of the shared
' parameters.
Namespace XmlNetistFiles
Public Class XLambertDouble
    Inherits XProjection

    Public Sub New()
        MyBase.prType = [Type].LDP
    End Sub

    Public Sub New(x As XElement)
        MyBase.New(x)
        MyBase.prType = [Type].LDP
        Me.sp1 = Double.Parse(x.Element("SP1").Value, System.Globalization.CultureInfo.InvariantCulture)
        Me.sp2 = Double.Parse(x.Element("SP2").Value, System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Overrides Function CreateXml() As XElement
        Dim x = MyBase.CreateXml
        x.Add(New XElement("SP1", sp1),
              New XElement("SP2", sp2))
        Return x
    End Function

    Public Overrides Function GetProjectionFormula(ellipsoid As Ellipsoid) As ProjectionFormulas.ProjectionFormula
        Return New ProjectionFormulas.LambertConformalConicProjectionFormula( _
                    sp1, sp2, cp, cm, FN, FE, ellipsoid)
    End Function

    Public Overrides ReadOnly Property ProjectionTypeString As String
        Get
            Return "Lambert Double Parallel"
        End Get
    End Property

    Private sp1 As Double
    ''' <summary>
    ''' Shown as degree-minute-second text with 5 as the precision argument. The setter parses
    ''' straight into sp1 with a limit of 90 and ignores the parse result; the second parallel below
    ''' works the same way.
    ''' </summary>
    Public Property FirstStandardParallelDMS As String
        Get
            Return Degree.Deg2Dms(sp1, 5)
        End Get
        Set(value As String)
            Degree.TryParseDMS(value, 90, sp1)
        End Set
    End Property

    Private sp2 As Double
    Public Property SecondStandardParallelDMS As String
        Get
            Return Degree.Deg2Dms(sp2, 5)
        End Get
        Set(value As String)
            Degree.TryParseDMS(value, 90, sp2)
        End Set
    End Property

End Class
End Namespace
