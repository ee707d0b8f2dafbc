Imports System.Globalization
Imports System.Text
Imports Check3Dcore

''' <summary>
''' The left and right trials of one recording, with the marker template and stereo calibration
''' that turn their clicks into 3D coordinates for export.
''' </summary>
Public Class clsTrialPair

    ''' <summary>
    ''' Indexed by clsAnalysisInfo.CAMERA_SIDE. A slot may be Nothing: that side has no clicks.
    ''' </summary>
    Private Trials(1) As clsDigitisationSingleTrial
    Private MarkerConfig As clsMarkerConfig
    Private StereoCalibration As clsStereoCalibration

    Public Sub New(LeftTrial As clsDigitisationSingleTrial, RightTrial As clsDigitisationSingleTrial, MarkerConfig As clsMarkerConfig, StereoCalibration As clsStereoCalibration)
        Me.Trials(clsAnalysisInfo.CAMERA_SIDE.Left) = LeftTrial
        Me.Trials(clsAnalysisInfo.CAMERA_SIDE.Right) = RightTrial
        Me.MarkerConfig = MarkerConfig
        Me.StereoCalibration = StereoCalibration
    End Sub

    ''' <summary>
    ''' CSV writes the text to filename (replacing it); Clipboard puts the same text on the
    ''' clipboard and ignores filename.
    ''' </summary>
    Public Sub ExportData(ExportMode As ctrlExportOptions.ExportMode, filename As String)
        If ExportMode = ctrlExportOptions.ExportMode.CSV Then
            IO.File.WriteAllText(filename, ExportText())
        Else
            System.Windows.Forms.Clipboard.SetText(ExportText())
        End If
    End Sub

    ''' <summary>
    ''' A header row, then one row per frame (0 to the larger FrameCount of the loaded trials, less
    ''' one): the frame, then per template marker X,Y,Z (blank unless clicked on both sides) and,
    ''' with IsIncludeUVdata, the left and right clicked pixels uL,vL,uR,vR (blank per unclicked
    ''' side). Numbers use the invariant culture.
    ''' </summary>
    Public Function ExportText() As String
        Dim IsUV As Boolean = clsSettings.mySettings.IsIncludeUVdata
        Dim Markers As List(Of clsMarkerConfig.MARKER) = MarkerConfig.Markers
        Dim sb As New StringBuilder

        Dim header As New List(Of String) From {"Frame"}
        For Each m As clsMarkerConfig.MARKER In Markers
            header.AddRange({m.label & "_X", m.label & "_Y", m.label & "_Z"})
            If IsUV Then header.AddRange({m.label & "_uL", m.label & "_vL", m.label & "_uR", m.label & "_vR"})
        Next
        sb.AppendLine(String.Join(",", header))

        Dim FrameCount As Integer = 0
        For Each t As clsDigitisationSingleTrial In Trials
            If t IsNot Nothing Then FrameCount = Math.Max(FrameCount, t.FrameCount)
        Next

        For Frame As Integer = 0 To FrameCount - 1
            ' Clicks(side)(i) is marker i's click on that side, Nothing when unclicked.
            Dim Clicks(1) As List(Of System.Windows.Point?)
            For Side As Integer = 0 To 1
                Clicks(Side) = New List(Of System.Windows.Point?)
                For Each m As clsMarkerConfig.MARKER In Markers
                    If Trials(Side) Is Nothing Then
                        Clicks(Side).Add(Nothing)
                    Else
                        Clicks(Side).Add(Trials(Side).GetDigitisedPoint(Frame, m.ID))
                    End If
                Next
            Next

            ' The markers clicked on both sides are reconstructed together; Both(k) is the marker
            ' index of Coords(k).
            Dim Both As New List(Of Integer)
            Dim LeftPoints As New List(Of System.Windows.Point)
            Dim RightPoints As New List(Of System.Windows.Point)
            For i As Integer = 0 To Markers.Count - 1
                If Clicks(0)(i).HasValue AndAlso Clicks(1)(i).HasValue Then
                    Both.Add(i)
                    LeftPoints.Add(Clicks(0)(i).Value)
                    RightPoints.Add(Clicks(1)(i).Value)
                End If
            Next
            Dim Coords As List(Of clsStereoCalibration.POINT_3D) = Nothing
            If Both.Count > 0 Then Coords = StereoCalibration.Return3DCoords(LeftPoints, RightPoints)

            Dim row As New List(Of String) From {Frame.ToString(CultureInfo.InvariantCulture)}
            For i As Integer = 0 To Markers.Count - 1
                Dim k As Integer = Both.IndexOf(i)
                If k >= 0 Then
                    row.AddRange({Num(Coords(k).x), Num(Coords(k).y), Num(Coords(k).z)})
                Else
                    row.AddRange({"", "", ""})
                End If
                If IsUV Then
                    For Side As Integer = 0 To 1
                        If Clicks(Side)(i).HasValue Then
                            row.AddRange({Num(Clicks(Side)(i).Value.X), Num(Clicks(Side)(i).Value.Y)})
                        Else
                            row.AddRange({"", ""})
                        End If
                    Next
                End If
            Next
            sb.AppendLine(String.Join(",", row))
        Next

        Return sb.ToString
    End Function

    Private Shared Function Num(value As Double) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

End Class
