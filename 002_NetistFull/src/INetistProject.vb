' Declares what a project object must provide: saving to and loading from a file path, a flag for
' unsaved changes, options and a network view, and network computations and data imports whose
' variant is chosen by enum arguments.
Option Explicit On
Public Interface INetistProject

    Enum AdjustmentType
        Normal
        Inner
        SemiInner
    End Enum

    Enum InputFileType
        Text
        Excel
    End Enum

    ReadOnly Property NetworkView As NetView

    ReadOnly Property ProjectName As String

    Property HasChanges As Boolean

    Sub SaveNetistProject()

    Sub LoadNetistProject()

    Property ProjectOptions As NetistOptions

    Property ProjectFilePath As String

    Sub Adjust(type As AdjustmentType)

    Sub VarianceComponentEstimation()

    Sub Approximate()

    Sub GeoidInterpolation()

    Sub ImportFile(type As InputFileType)

End Interface
