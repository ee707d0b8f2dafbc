Imports Emgu.CV


Public Class clsEMGUutilites

#Region "CALIBRATION FUNCTINS"
    ''' <summary>
    ''' Builds option flags for calibration. K3 is always fixed. Each flag is a separate bit added
    ''' at most once, so adding equals a bitwise Or.
    ''' </summary>
    Public Shared Function SpecifyFlags(ByVal IsFixPrincipalPoint As Boolean, ByVal IsCalculateRadialDistortion As Boolean, ByVal IsCalculateTangentialDistortion As Boolean, Optional ByVal IsFixIntrinics As System.Nullable(Of Boolean) = Nothing) As CvEnum.CALIB_TYPE
        Dim calibFlag As CvEnum.CALIB_TYPE

        'SPECIFYING AS FINAL CAMERA MATRIX
        calibFlag = CvEnum.CALIB_TYPE.CV_CALIB_FIX_K3 'k3 is fixed; start from this flag

        'specify if we are to fix principal point during calibration
        If IsFixPrincipalPoint Then
            calibFlag += CvEnum.CALIB_TYPE.CV_CALIB_FIX_PRINCIPAL_POINT
        End If

        'specify what type of radial distortion are computed
        If Not IsCalculateRadialDistortion Then
            'set the radial distortion as 0
            calibFlag += CvEnum.CALIB_TYPE.CV_CALIB_FIX_K1
            calibFlag += CvEnum.CALIB_TYPE.CV_CALIB_FIX_K2
        End If

        'specify what type of tangental distortion are computed
        If Not IsCalculateTangentialDistortion Then
            'set the tangental distortion as 0
            calibFlag += CvEnum.CALIB_TYPE.CV_CALIB_ZERO_TANGENT_DIST
        End If

        'if we want to fix the initial camera matrix estimates while finding the optimal focal lengths and principal point
        If IsFixIntrinics = True Then
            'fixes camera matrix and disortion are fixed after first estimation..use this after the first time calbration is done
            calibFlag += CvEnum.CALIB_TYPE.CV_CALIB_FIX_INTRINSIC
        End If


        Return calibFlag
    End Function

#End Region


End Class
