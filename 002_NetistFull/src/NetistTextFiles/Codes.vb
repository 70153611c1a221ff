' Gathers fixed text codes in one place. Each read-only property returns a short upper-case tag
' for one kind of entry, such as a station, coordinates, height, standard deviation or geoid
' value, or a total-station, direction, distance, angle, GNSS or levelling observation.
Namespace NetistTextFiles
''' <summary>
''' The properties hold no state, so an instance is needed only to reach the constants. Because the
''' class is Friend, it is visible only inside its own assembly.
''' </summary>
Friend Class Codes
    Public ReadOnly Property Station As String
        Get
            Return "ST"
        End Get
    End Property
    Public ReadOnly Property GeodeticCoords As String
        Get
            Return "G"
        End Get
    End Property
    Public ReadOnly Property ProjectedCoords As String
        Get
            Return "P"
        End Get
    End Property
    Public ReadOnly Property Height As String
        Get
            Return "H"
        End Get
    End Property
    Public ReadOnly Property StationSd As String
        Get
            Return "SD"
        End Get
    End Property
    Public ReadOnly Property Geoid As String
        Get
            Return "GEO"
        End Get
    End Property
    Public ReadOnly Property TotalStation As String
        Get
            Return "TS"
        End Get
    End Property
    Public ReadOnly Property Direction As String
        Get
            Return "DIR"
        End Get
    End Property
    Public ReadOnly Property Distance As String
        Get
            Return "DS"
        End Get
    End Property
    Public ReadOnly Property ZenithAngle As String
        Get
            Return "ZA"
        End Get
    End Property
    Public ReadOnly Property HorizontalAngle As String
        Get
            Return "HA"
        End Get
    End Property
    Public ReadOnly Property GNSSBaseline As String
        Get
            ' GNSSBaseline and GNSSLevelling begin with the same G as GeodeticCoords, so matching
            ' must compare whole tokens, not prefixes.
            Return "GB"
        End Get
    End Property
    Public ReadOnly Property GNSSLevelling As String
        Get
            Return "GL"
        End Get
    End Property
    Public ReadOnly Property SpiritLevelling As String
        Get
            Return "SL"
        End Get
    End Property
    Public ReadOnly Property Azimuth As String
        Get
            Return "AZ"
        End Get
    End Property
End Class
End Namespace
