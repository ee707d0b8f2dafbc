''' <summary>
''' Holds only a camera-side enumeration, numbering Left 0 and Right 1.
''' </summary>
Public Class clsAnalysisInfo

    Public Enum CAMERA_SIDE
        Left = 0
        Right = 1
    End Enum


End Class
