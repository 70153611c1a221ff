''' <summary>
''' Shared drawing settings: pens, brush and font for stations, pens for ellipses and for each
''' observation type, an ellipse scale factor, and switches that hide observations or ellipses, with
''' relative ellipses hidden by default.
''' </summary>
Public Class NetViewOptions
    Public Shared Property StationPen As Pen = Pens.Black
    Public Shared Property StationBrush As Brush = Brushes.Black
    Public Shared Property StationFont As Font = SystemFonts.DefaultFont
    Public Shared Property AbsEllipsePen As Pen = Pens.Brown
    Public Shared Property RelEllipsePen As Pen = Pens.Gray
    Public Shared Property EllipseScaler As Single = 1
    Public Shared Property GNSSColor As Pen = Pens.Red
    Public Shared Property LevellingColor As Pen = Pens.Green
    Public Shared Property TotalStationColor As Pen = Pens.CadetBlue
    Public Shared Property HideObservations As Boolean = False
    Public Shared Property HideAbsEllipses As Boolean = False
    Public Shared Property HideRelEllipses As Boolean = True
End Class
