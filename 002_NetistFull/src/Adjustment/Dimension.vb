' Enumerates the dimensional cases an adjustment can be computed in.
Namespace Adjustment
Public Enum Dimension
    Vertical
    Projected2D
    Geodetic2D
    Geodetic3D
End Enum
End Namespace
