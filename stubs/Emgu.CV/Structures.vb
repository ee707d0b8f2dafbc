' Stand-in for Emgu CV 2.x (not served): the colour, point and criteria structures Check3D uses.

Namespace [Structure]

    ''' <summary>One 8-bit grey channel.</summary>
    Public Structure Gray
        Implements IColor
        Public ReadOnly Property Dimension As Integer Implements IColor.Dimension
            Get
                Return 1
            End Get
        End Property
    End Structure

    ''' <summary>Three channels; stored blue, green, red in memory as a Bitmap is.</summary>
    Public Structure Rgb
        Implements IColor
        Public ReadOnly Property Dimension As Integer Implements IColor.Dimension
            Get
                Return 3
            End Get
        End Property
    End Structure

    Public Structure Bgr
        Implements IColor
        Public Blue, Green, Red As Double

        Public Sub New(blue As Double, green As Double, red As Double)
            Me.Blue = blue
            Me.Green = green
            Me.Red = red
        End Sub

        Public ReadOnly Property Dimension As Integer Implements IColor.Dimension
            Get
                Return 3
            End Get
        End Property
    End Structure

    Public Structure MCvPoint3D32f
        Public x, y, z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub
    End Structure

    ''' <summary>Stop after a number of iterations.</summary>
    Public Structure MCvTermCriteria
        Public max_iter As Integer

        Public Sub New(maxIteration As Integer)
            max_iter = maxIteration
        End Sub
    End Structure

End Namespace

Namespace CvEnum

    ''' <summary>Calibration flags; the values are OpenCV's.</summary>
    Public Enum CALIB_TYPE
        CV_CALIB_FIX_PRINCIPAL_POINT = 4
        CV_CALIB_ZERO_TANGENT_DIST = 8
        CV_CALIB_FIX_K1 = 32
        CV_CALIB_FIX_K2 = 64
        CV_CALIB_FIX_K3 = 128
        CV_CALIB_FIX_INTRINSIC = 256
    End Enum

    Public Enum CALIB_CB_TYPE
        ADAPTIVE_THRESH = 1
        NORMALIZE_IMAGE = 2
    End Enum

End Namespace

''' <summary>Number of channels of a colour type.</summary>
Public Interface IColor
    ReadOnly Property Dimension As Integer
End Interface
