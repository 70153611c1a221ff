' Keeps the settings of one network project and stores them in a ".nex" XML file. A project is
' built either from a ProjectType or from a file path. The ProjectType route creates a GRS80
' ellipsoid, a local stereographic projection and default weights. The file-path route reads the
' root Type attribute and the General, AprioriVar and Adjustment sections. SaveToXml writes the
' element names that the loading constructor reads. Copy starts from the type-based defaults and
' then overwrites every setting.
Imports System.Xml.Linq
Imports NetistFull.XmlNetistFiles

Public Class NetistOptions

    Public Enum ProjectType
        Vertical
        Horizontal
        Local3d
        Geodetic
    End Enum
    Public Enum CoordinateType
        Geodetic
        Projected
    End Enum
    Public Enum HeightType
        Ellipsoidal
        Orthometric
    End Enum
    Public Enum LevellingWeightType
        Length
        StandardDeviation
    End Enum
    Public Enum GpsLevellingModelType
        ScaleOnly
        TiltsOnly
        TiltsAndScale
        None
    End Enum


    ''' <summary>
    ''' Set only by the constructors and not changed afterwards; it is saved as the Type attribute
    ''' of the root element.
    ''' </summary>
    Private _projectType As ProjectType
    Public ReadOnly Property NetistProjectType As ProjectType
        Get
            Return _projectType
        End Get
    End Property
    Public Property UsedEllipsoid As XEllipsoid
    Public Property UsedProjection As XProjection
    Public Property UsedCoordinateType As CoordinateType
    Public Property HeightMode As HeightType
    Public Property GeoidFilePath As String
    Public Property LevellingAccuracy As Double
    Public Property UsedLevellingSdType As LevellingWeightType
    Public Property UsedGpsLevellingModel As GpsLevellingModelType
    Public Property DefaultGeoidHeightAcc As Double
    ''' <summary>
    ''' Scalni parametry zatim neřešíme, proto je průměrný zkreslovací faktor 1
    ''' </summary>
    Public Property AverageScaleFactor As Double
    Public Property AprioriVariances As VarianceGroups
    ''' <summary>
    ''' Assigned only in the constructors and in Copy. Callers receive this same instance through
    ''' the read-only property and can still change its values.
    ''' </summary>
    Private _adjOptions As AdjustmentOptions
    Public ReadOnly Property AdjustmentOptions As AdjustmentOptions
        Get
            Return _adjOptions
        End Get
    End Property

    ''' <summary>
    ''' The ellipsoid and projection are built as XML elements and passed to the XML constructors,
    ''' the same route used when loading a file.
    ''' </summary>
    Sub New(projectType As ProjectType)
        _projectType = projectType
        'ellipsoid
        Dim ell As New XElement("Ellipsoid")
        ell.Add(New XAttribute("Name", "GRS80"))
        ell.Add(New XElement("A", "6378137.000"))
        ell.Add(New XElement("INVF", "298.257222101"))
        Me.UsedEllipsoid = New XEllipsoid(ell)
        'projection
        Dim proj As New XElement("Projection")
        proj.Add(New XAttribute("Type", "SG"))
        proj.Add(New XAttribute("Name", "Local"))
        proj.Add(New XElement("CP", "0"))
        proj.Add(New XElement("CM", "0"))
        proj.Add(New XElement("SF", "1"))
        proj.Add(New XElement("FN", "0"))
        proj.Add(New XElement("FE", "0"))
        Me.UsedProjection = New XStereographic(proj)

        ' Enum properties that are left unset keep their first member. For Vertical neither branch
        ' runs, so the coordinate type stays Geodetic and HeightMode stays Ellipsoidal. Horizontal
        ' also keeps HeightMode Ellipsoidal.
        If projectType = ProjectType.Horizontal Then
            Me.UsedCoordinateType = CoordinateType.Projected
        ElseIf projectType = ProjectType.Local3d Then
            Me.UsedCoordinateType = CoordinateType.Projected
            ' Local3d replaces the GRS80 ellipsoid with one named "None" that has the same A and
            ' INVF text.
            Dim ellSph As New XElement("Ellipsoid")
            ellSph.Add(New XAttribute("Name", "None"))
            ellSph.Add(New XElement("A", "6378137.000"))
            ellSph.Add(New XElement("INVF", "298.257222101"))
            Me.UsedEllipsoid = New XEllipsoid(ellSph)
            Me.HeightMode = HeightType.Orthometric
        ElseIf projectType = ProjectType.Geodetic Then
            Me.UsedCoordinateType = CoordinateType.Geodetic
            Me.HeightMode = HeightType.Ellipsoidal
        End If
        Me.GeoidFilePath = "GeoidModelling/egm08_egsaTranslOnly.grd"
        Me.UsedGpsLevellingModel = GpsLevellingModelType.ScaleOnly
        Me.UsedLevellingSdType = LevellingWeightType.Length
        Me.LevellingAccuracy = 0.01
        Me.DefaultGeoidHeightAcc = 0.5
        Me.AverageScaleFactor = 1
        Me.AprioriVariances = New VarianceGroups
        _adjOptions = New AdjustmentOptions()
    End Sub
    ''' <summary>
    ''' Loads filePath plus ".nex". A missing required element throws NullReferenceException when
    ''' its .Value is read.
    ''' </summary>
    Sub New(filePath As String)
        Dim xRoot As XElement = XDocument.Load(NexPath(filePath)).Root
        Dim parsed As Boolean = False
        ' parsed becomes True when any enum text fails Enum.TryParse, which matches names
        ' case-sensitively and also accepts numeric text. Reading still continues through every
        ' section, and the throw comes only at the end.
        If Not System.Enum.TryParse(xRoot.Attribute("Type").Value, _projectType) Then parsed = True
        With xRoot.Element("General")
            Me.UsedEllipsoid = New XEllipsoid(.Element("Ellipsoid"))
            Me.UsedProjection = XProjection.CreateXmlProjection(.Element("Projection"))
            If Not System.Enum.TryParse(.Element("CoordType").Value, Me.UsedCoordinateType) Then parsed = True
            If Not System.Enum.TryParse(.Element("HeightMode").Value, Me.HeightMode) Then parsed = True
            If Not System.Enum.TryParse(.Element("LevellingSdType").Value, Me.UsedLevellingSdType) Then parsed = True
            If Not System.Enum.TryParse(.Element("GpsLevellingModel").Value, Me.UsedGpsLevellingModel) Then parsed = True
            ' Number fields fall back to the same defaults as the type-based constructor.
            ' AllowThousands lets text such as "1,000.5" parse.
            If Not System.Double.TryParse(.Element("LevellingAcc").Value, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, Me.LevellingAccuracy) Then Me.LevellingAccuracy = 0.01
            If Not System.Double.TryParse(.Element("DefaultGeoidHeightAcc").Value, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, Me.DefaultGeoidHeightAcc) Then Me.DefaultGeoidHeightAcc = 0.5
            ' AverageScaleFactor is optional, and an absent element gives 1.0. Text that is
            ' present but fails to parse leaves 0, because TryParse writes back through the ByRef
            ' property argument.
            Dim xScaleFact As XElement = .Element("AverageScaleFactor")
            Me.AverageScaleFactor = 1.0
            If xScaleFact IsNot Nothing Then System.Double.TryParse(xScaleFact.Value, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, Me.AverageScaleFactor)
            Me.GeoidFilePath = .Element("GeoidFilePath").Value
        End With
        Me.AprioriVariances = New VarianceGroups(xRoot.Element("AprioriVar"))
        Me._adjOptions = New AdjustmentOptions(xRoot.Element("Adjustment"))
        If parsed Then Throw New NullReferenceException
    End Sub

    ''' <summary>
    ''' The General children are written in a different order than they are read, which does not
    ''' matter because loading looks each one up by name. Any existing file at filePath plus ".nex"
    ''' is overwritten.
    ''' </summary>
    Public Sub SaveToXml(filePath As String)
        Dim xDoc As New XDocument(New XDeclaration("1.0", "utf-8", "yes"))
        xDoc.Add(New XElement("Project", New XAttribute("Type", _projectType)))
        Dim xGeneral As New XElement("General")
        xGeneral.Add(Me.UsedProjection.CreateXml)
        xGeneral.Add(Me.UsedEllipsoid.CreateXml)
        ' Enum values are written as their names, which Enum.TryParse reads back.
        xGeneral.Add(New XElement("CoordType", Me.UsedCoordinateType), _
                     New XElement("HeightMode", Me.HeightMode), _
                     New XElement("LevellingSdType", Me.UsedLevellingSdType), _
                     New XElement("LevellingAcc", Me.LevellingAccuracy), _
                     New XElement("GeoidFilePath", Me.GeoidFilePath), _
                     New XElement("GpsLevellingModel", Me.UsedGpsLevellingModel), _
                     New XElement("DefaultGeoidHeightAcc", Me.DefaultGeoidHeightAcc), _
                     New XElement("AverageScaleFactor", Me.AverageScaleFactor))
        xDoc.Root.Add(xGeneral)
        xDoc.Root.Add(Me._adjOptions.CreateXml)
        xDoc.Root.Add(Me.AprioriVariances.CreateXmlVariances)
        xDoc.Save(NexPath(filePath))
    End Sub
    ''' <summary>
    ''' The extension is always appended: "proj" becomes "proj.nex", while "proj.nex" becomes
    ''' "proj.nex.nex".
    ''' </summary>
    Private Function NexPath(filePath As String) As String
        Return String.Format("{0}.nex", filePath)
    End Function
    Function Copy() As NetistOptions
        ' The type-based constructor first builds defaults, which the initializer then overwrites.
        ' The ellipsoid and projection are recreated from their own XML, so the copy gets new
        ' objects. The private _adjOptions can be set here because the initializer runs inside the
        ' class.
        Return New NetistOptions(NetistProjectType) With {
            .UsedEllipsoid = New XEllipsoid(Me.UsedEllipsoid.CreateXml),
            .UsedProjection = XProjection.CreateXmlProjection(Me.UsedProjection.CreateXml),
            .UsedCoordinateType = Me.UsedCoordinateType,
            .HeightMode = Me.HeightMode,
            .GeoidFilePath = Me.GeoidFilePath,
            .LevellingAccuracy = Me.LevellingAccuracy,
            .UsedLevellingSdType = Me.UsedLevellingSdType,
            .UsedGpsLevellingModel = Me.UsedGpsLevellingModel,
            .DefaultGeoidHeightAcc = Me.DefaultGeoidHeightAcc,
            .AverageScaleFactor = Me.AverageScaleFactor,
            .AprioriVariances = Me.AprioriVariances.Copy,
            ._adjOptions = Me._adjOptions.Copy
        }
    End Function
End Class
