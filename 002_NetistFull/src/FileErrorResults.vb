''' <summary>
''' The error log of a text or Excel import: the importers append their rejected lines to txtbox.
''' </summary>
Public Class FileErrorResults

End Class
