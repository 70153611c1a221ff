''' <summary>
''' Holds a set of results as auto-implemented properties with no logic of its own. The members are
''' Integer, Double, Boolean and String scalars, one-dimensional Double, String and Int32 arrays,
''' and rectangular Double(,) matrices. Outside code assigns and reads every value. Nothing here
''' checks that related arrays share a length or that a matrix is square.
''' </summary>
Public Class Projdata
    ''' <summary>
    ''' The constructor does nothing. After New, every array and String property is Nothing, each
    ''' numeric property is 0 and each Boolean is False, so callers must assign an array before
    ''' indexing it.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property respar As Integer

    Public Property resunk As Integer

    ''' <summary>
    ''' An array property stores the reference it is given, so later element changes made through
    ''' any other holder of that array show up here too.
    ''' </summary>
    Public Property respoints() As String()

    Public Property resxa() As Double()

    Public Property resvkapl() As Double()
    Public Property rescvl() As Double()
    Public Property rescyl() As Double()
    Public Property ress1() As String()
    Public Property ress2() As String()
    Public Property resy() As Double()
    Public Property respar1() As Integer
    Public Property respartri() As Integer
    Public Property rescxdgv() As Double()
    Public Property resRedud() As Double()
    Public Property resCxobs() As Double()
    Public Property resCxc() As Double()
    Public Property resskap22() As Double
    Public Property resple() As String()
    ''' <summary>
    ''' String scalars such as this one start as Nothing until assigned.
    ''' </summary>
    Public Property reselax() As String
    Public Property residentdesm() As Integer
    ''' <summary>
    ''' Int32() is the same type as Integer(), so the mixed spellings across this class make no
    ''' difference to callers.
    ''' </summary>
    Public Property resdesmtype() As Int32()
    Public Property respross() As Double()
    Public Property resw() As Double()
    Public Property resf() As Integer
    Public Property resstdtri() As Double()
    Public Property resL() As Double()
    Public Property resso1() As Double
    Public Property resso2() As Double
    Public Property resso3() As Double
    Public Property resgrp1() As Double
    Public Property resgrp2() As Double
    Public Property respargps() As Integer
    Public Property resHELP2() As Double()
    ''' <summary>
    ''' Both bounds of a Double(,) property come only from the array the caller assigns, for example
    ''' a 3-by-3 matrix has upper bounds 2 and 2.
    ''' </summary>
    Public Property resp() As Double(,)
    Public Property resy1() As Double()
    Public Property ress11() As String()
    Public Property ress21() As String()
    Public Property ress12() As String()
    Public Property ress22() As String()
    Public Property resytri() As Double()
    Public Property resN() As Double(,)
    Public Property resu() As Double()
    Public Property resa() As Double(,)
    Public Property resb() As Double()
    Public Property resref() As Int32()
    Public Property resfi1() As Double()
    Public Property resfi2() As Double()
    Public Property reslamda1() As Double()
    Public Property reslamda2() As Double()
    Public Property resh1() As Double()
    Public Property resh2() As Double()
    Public Property resH1gps() As Double()
    Public Property resH2gps() As Double()
    Public Property resS1gps() As String()
    Public Property resS2gps() As String()
    Public Property resstdgps() As Double()
    Public Property resygps() As Double()
    Public Property resSgps() As Double()
    Public Property resNyy() As Double(,)
    Public Property resNxy() As Double(,)
    Public Property resBgps() As Double(,)
    Public Property resuy() As Double()
    Public Property resper() As Integer
    Public Property resAcctype() As Integer
    Public Property resOptsso1() As Double
    Public Property resOptsso2() As Double
    Public Property resOptsso3() As Double
    Public Property resmultiply() As Integer
    Public Property rootgrid() As String
    Public Property resmereswt() As String()
    Public Property resell() As Integer
    Public Property DN() As Integer
    Public Property resOrtho1() As Double()
    Public Property resOrtho2() As Double()
    Public Property resOrtho3() As Double()
    Public Property resGMODEL1() As Double
    Public Property resGMODEL2() As Double
    Public Property resGMODEL3() As Double
    Public Property watch() As Double
    Public Property resExor() As Double()
    Public Property resTtest() As Int32()
    Public Property resOrthoExor() As Double()
    ''' <summary>
    ''' A Boolean flag reads False until code sets it, so an unset flag looks the same as one set to
    ''' False.
    ''' </summary>
    Public Property resFtest() As Boolean

    Public Property scale() As Boolean

    Public Property innercanceled() As Boolean

        ''' <summary>
        ''' The deeper indentation has no effect, since this is still an ordinary property of the
        ''' class.
        ''' </summary>
        Public Property CxFull() As Double(,)

        Public Property Qyy() As Double(,)



    Public Property Ctheta() As Double()

    Public Property MultiplyAccFalse() As Boolean

        Public Property reslmeso() As Double

        Public Property ADJUSTEDGNSSY() As Double()

        Public Property VFULLGNSS() As Double()

        Public Property statExtError() As Double

            ''' <summary>
            ''' These Double values read 0.0 until assigned, so a computed zero cannot be told apart
            ''' from an unset value.
            ''' </summary>
            Public Property statFLeft() As Double

            Public Property statFRight() As Double

            Public Property statFMiddle() As Double
    End Class
