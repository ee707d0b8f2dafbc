''' <summary>
''' Holds one calibration image's results: its file name, its reprojection error (Nothing when none
''' was computed), an exclusion flag, per-corner errors and detected corners. The single-argument
''' constructor marks an entry as view-only with no results, and ctrlDisplayErrorEntry keeps such an
''' entry enabled even when no corners were found.
''' </summary>
Public Class clsReprojErrors
    Public Property Filename As String

    Public Property ProjError As Single?
    Public Property IsExcluded As Boolean
    Public Property ProjErrors As List(Of Windows.Point)
    Public Property IsCornersFound As Boolean
    Public Property Corners As List(Of Windows.Point)

    Public Property IsJustView As Boolean = False


    Public Sub New(ByVal Filename As String)
        Me.Filename = Filename
        IsJustView = True
    End Sub

    Public Sub New(ByVal Filename As String, ByVal ProjError As Single?, ByVal IsExcluded As Boolean,
                    ByVal ProjErrors As List(Of Windows.Point), ByVal IsCornersFound As Boolean, ByVal Corners As List(Of Windows.Point))
        Me.Filename = Filename
        Me.ProjError = ProjError
        Me.IsExcluded = IsExcluded
        Me.ProjErrors = ProjErrors
        Me.IsCornersFound = IsCornersFound
        Me.Corners = Corners
    End Sub

End Class
