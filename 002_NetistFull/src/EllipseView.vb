''' <summary>
''' Holds an ellipse's two semi-axes and an integer rotation angle. The constructor multiplies each
''' axis by 30, and A and B also multiply by NetViewOptions.EllipseScaler on every read.
''' </summary>
Public Structure EllipseView
    Sub New(ByVal a As Single, ByVal b As Single, theta As Integer)
        Me._a = a * 30.0F
        Me._b = b * 30.0F
        Me._theta = theta
    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Tests the scaled values, so a zero EllipseScaler also makes the ellipse empty.
            Return Me.A = 0 And Me.B = 0
        End Get
    End Property

    Private _a As Single
    Public ReadOnly Property A() As Single
        Get
            Return _a * NetViewOptions.EllipseScaler
        End Get
    End Property

    Private _b As Single
    Public ReadOnly Property B() As Single
        Get
            Return _b * NetViewOptions.EllipseScaler
        End Get
    End Property

    Private _theta As Integer
    Public ReadOnly Property Theta() As Integer
        Get
            Return _theta
        End Get
    End Property

End Structure
