Imports System.Windows.Forms

Namespace Adjustment

Public Class Ellipse
    Private _semiA As Double
    Private _semiB As Double

    Private _azimuth As Double
    ''' <summary>
    ''' The semi-axes are square roots of the eigenvalues of the N/E covariance, times scaler. For
    ''' example, varN 4, varE 1, varNE 0 and scaler 1 give b 2.5, c 1.5, semiA 2, semiB 1 and
    ''' azimuth 0.
    ''' </summary>
    Public Sub New(varN As Double, varE As Double, varNE As Double, scaler As Double)
        'NOTE:Azimuths are considered to be positive from north and increase towards east they are aways in radians
        Const a = 0.00000001
        Dim b = (varE + varN) * 0.5
        Dim c = Math.Pow(varE - varN, 2) + 4.0 * Math.Pow(varNE, 2)
        c = 0.5 * Math.Sqrt(Math.Max(c, 0.0)) '('if there was a legative turn to zero by max
        _semiA = Math.Sqrt(Math.Max(b + c, 0) * scaler)
        _semiB = Math.Sqrt(Math.Max(b - c, 0) * scaler)
        ' Azinuth
        b = varN - varE
        ' When varN and varE differ by at most 1e-8 and varNE is at most 1e-8 in size, the azimuth is 0.
        If (Math.Abs(b) > a OrElse Math.Abs(varNE) > a) Then
            _azimuth = 0.5 * Math.Atan2(2 * varNE, b)
        Else
            _azimuth = 0
        End If
    End Sub
    Public Function ConstructEllipseView() As EllipseView
        Dim newa = If(Double.IsNaN(_semiA) Or Double.IsInfinity(_semiA), 0F, CType(_semiA, Single))
        Dim newb = If(Double.IsNaN(_semiB) Or Double.IsInfinity(_semiB), 0F, CType(_semiB, Single))
        ' CType rounds the azimuth to whole degrees. NaN or infinite axes are shown as 0.
        Dim az = CType(_azimuth * 180 / Math.PI, Integer)
        Dim View As New EllipseView(newa, newb, az)
        Return View
    End Function
    ''' <summary>
    ''' Reports the stored axis divided by 100, while ConstructEllipseView passes the undivided
    ''' value.
    ''' </summary>
    Public ReadOnly Property SemiA As Double
        Get
            Return _semiA / 100
        End Get
    End Property

    Public ReadOnly Property SemiB As Double
        Get
            Return _semiB / 100
        End Get
    End Property

    Public ReadOnly Property Azimuth As Double
        Get
            Return _azimuth
        End Get
    End Property
End Class
End Namespace
