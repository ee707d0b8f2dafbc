''' <summary>
''' Plots sets of 2D points, labelled in pixels, as coloured diamond markers on the zedMain graph.
''' Reset fixes both axes to -4..4 and sets the titles and background. AddPointSeries replaces all
''' curves with one marker series per non-empty list. Hovering a marker puts that series' label in
''' the graph title until the next hover or Reset.
''' </summary>
Public Class ctrlProjErrors

    ''' <summary>
    ''' RESET CONTROL
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        With zedMain
            zedMain.GraphPane.IsFontsScaled = False
            'reset plot
            With zedMain.GraphPane
                'defines x axis
                .XAxis.Scale.MinAuto = False
                .XAxis.Scale.MaxAuto = False
                .XAxis.Scale.MajorStepAuto = False

                'defines y axis
                .YAxis.Scale.MinAuto = False
                .YAxis.Scale.MaxAuto = False
                .YAxis.Scale.MajorStepAuto = False

                ' Auto scaling is off, so the view stays at -4..4 on both axes; a point such as
                ' (5, 0) lies outside it.
                .XAxis.Scale.Min = -4
                .XAxis.Scale.Max = 4
                .XAxis.Scale.MajorStep = 1
                .XAxis.Scale.MinorStep = 0.5

                .YAxis.Scale.Min = -4
                .YAxis.Scale.Max = 4
                .YAxis.Scale.MajorStep = 1
                .YAxis.Scale.MinorStep = 0.5

                ' Set the titles and axis labels
                .Title.Text = "Proj Errors"
                .XAxis.Title.Text = "X (pixel)"
                .YAxis.Title.Text = "Y (pixel)"

                .Legend.IsVisible = False

                ' change background colours of zedgaph
                .Chart.Fill = New ZedGraph.Fill(Color.White, Color.FromArgb(255, Color.ForestGreen), 45.0F)
            End With

            .Invalidate()
        End With
    End Sub
    Public Sub AddPointSeries(ByVal xy() As List(Of Windows.Point), ByVal sGraphLabel As List(Of String))
        'prepare random colours
        Dim rand As New Random()
        Dim colours As New List(Of Color)
        ' One colour per series, index-aligned with xy; the upper bound of Next is exclusive, so
        ' each channel is 0..254.
        For i As Integer = 0 To UBound(xy)
            colours.Add(Color.FromArgb(rand.Next(0, 255), _
                                       rand.Next(0, 255), _
                                       rand.Next(0, 255)))
        Next

        With zedMain
            .IsShowPointValues = True

            Dim myPointPairList(xy.Count) As ZedGraph.PointPairList

            ' Clearing first means each call replaces the previous plot rather than adding to it.
            .GraphPane.CurveList.Clear()
            .GraphPane.GraphObjList.Clear()

            For h = 0 To xy.Count - 1
                myPointPairList(h) = New ZedGraph.PointPairList

                ' A Nothing or empty entry adds no curve but keeps its colour slot, so with three
                ' entries and xy(1) Nothing, curves 0 and 2 use colours(0), colours(2) and
                ' sGraphLabel(0), sGraphLabel(2); sGraphLabel needs an item for every index drawn.
                If Not xy(h) Is Nothing Then
                    For j As Integer = 0 To xy(h).Count - 1
                        myPointPairList(h).Add(xy(h)(j).X, xy(h)(j).Y)
                    Next

                    If myPointPairList(h).Count > 0 Then
                        'NOTE THE SPECIFYING A COLOUR MUST MATCH THE STYLE (IE, NOT SHOWING A LINE ONLY COLOUR SAID STYLE WITH NO LINE, NEED TO SET LINE.WIDTH = 0)
                        Dim myCurve As ZedGraph.LineItem = .GraphPane.AddCurve(sGraphLabel(h), myPointPairList(h), colours(h), ZedGraph.SymbolType.Diamond)
                        myCurve.Symbol.IsVisible = True
                        myCurve.Line.Width = 0.0F
                        myCurve.Line.IsVisible = False

                        myPointPairList(h) = New ZedGraph.PointPairList
                    End If
                End If


            Next
            .Invalidate()
        End With

    End Sub
    Private Function zedMain_PointValueEvent(ByVal sender As ZedGraph.ZedGraphControl, ByVal pane As ZedGraph.GraphPane, ByVal curve As ZedGraph.CurveItem, ByVal iPt As Integer) As String Handles zedMain.PointValueEvent
        ' The title keeps this label until Reset restores it.
        zedMain.GraphPane.Title.Text = curve.Label.Text
        zedMain.Invalidate()

        Return Nothing
    End Function


End Class
