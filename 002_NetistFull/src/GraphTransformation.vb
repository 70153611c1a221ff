''' <summary>
''' Class used for transformation between WF coordinates and device coordinates
''' </summary>
Public Class GraphTransformation

    ''' <summary>
    ''' Screen = (tx + x·ds, ty − y·ds).
    ''' </summary>
    Private tx As Double = 0.0, ty As Double = 0.0, ds As Double = 1.0           'translation and scaling factor

    ''' <summary>
    ''' Set default values for transformation
    ''' </summary>
    Sub SetDefaults()
        tx = 0.0
        ty = 0.0
        ds = 1.0
    End Sub

    Function Net2Graph(ByRef np As PointF) As PointF
        Dim nx = tx + np.X * ds
        ' Negated because screen y grows downward. With ds=2, tx=100, ty=50, the net point (10,5)
        ' maps to (120,40).
        Dim ny = ty - np.Y * ds 'y-axis inverted
        Return New PointF(CSng(nx), CSng(ny))
    End Function
    ''' <summary>
    ''' Inverse of Net2Graph: (120,40) maps back to (10,5). A ds of zero gives infinite or NaN
    ''' results.
    ''' </summary>
    Function Graph2Net(ByRef gp As PointF) As PointF
        Dim nx = (gp.X - tx) / ds
        Dim ny = (ty - gp.Y) / ds
        Return New PointF(CSng(nx), CSng(ny))
    End Function

    Public Property ScaleFactor() As Double
        Get
            Return ds
        End Get
        Set(value As Double)
            ds = value
        End Set
    End Property
    Public Property TranslationX() As Double
        Get
            Return tx
        End Get
        Set(value As Double)
            tx = value
        End Set
    End Property
    Public Property TranslationY() As Double
        Get
            Return ty
        End Get
        Set(value As Double)
            ty = value
        End Set
    End Property

End Class
