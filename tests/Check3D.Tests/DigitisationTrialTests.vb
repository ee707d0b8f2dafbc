Imports System.Windows

''' <summary>
''' Builds a two-marker template, clicks points into a trial at frame 3, and checks lookups and
''' template annotations both on the trial in memory and on a second copy loaded from the same file.
''' Marker 2 is made a circle while marker 1 keeps the type a new marker gets.
''' </summary>
Public Class DigitisationTrialTests

    ''' <summary>
    ''' Clicks at one frame for two markers (one clicked twice), plus one for a marker outside the
    ''' template; the same answers before and after loading the trial again from its file.
    ''' </summary>
    <Fact>
    Public Sub Trial_KeepsOnePointPerFrameAndMarker_AnnotatesTemplateMarkers_AndReloads()
        Dim Template As New clsMarkerConfig
        Template.AddNewMarker()
        Template.AddNewMarker()
        Dim Knee As clsMarkerConfig.MARKER = Template.Marker(2)
        Knee.markerType = clsMarkerConfig.MARKER_TYPE.circle
        Template.UpdateMarker(Knee)

        Dim Folder As String = TempFolder()
        Try
            Dim TrialResultsFilename As String = Path.Combine(Folder, "data.dig")
            ' The file does not exist yet, and LoadXML is expected to return an empty trial rather
            ' than fail.
            Dim Trial = clsDigitisationSingleTrial.LoadXML(TrialResultsFilename)
            Assert.Empty(Trial.GetcolAnnotations(3, Template))

            Trial.AddDigitisationPoint(3, New Point(10, 20), 1)
            Trial.AddDigitisationPoint(3, New Point(30.5, 40.25), 2)
            ' A second click for frame 3 and marker 1 replaces the first, which is why (11, 21) is
            ' the point expected below.
            Trial.AddDigitisationPoint(3, New Point(11, 21), 1)
            Trial.AddDigitisationPoint(3, New Point(50, 60), 7)

            ' No explicit save is called, so the reload passes only if each added point has
            ' already reached the file.
            Dim Reloaded = clsDigitisationSingleTrial.LoadXML(TrialResultsFilename)
            For Each t As clsDigitisationSingleTrial In {Trial, Reloaded}
                Assert.True(t.IsPointAtFrameAndMarkerID(3, 1))
                Assert.False(t.IsPointAtFrameAndMarkerID(4, 1))
                Assert.False(t.IsPointAtFrameAndMarkerID(3, 3))

                Dim col = t.GetcolAnnotations(3, Template).OrderBy(Function(a) a.MarkerID).ToList
                Assert.Equal({1, 2}, col.Select(Function(a) a.MarkerID))
                Assert.Equal(New Point(11, 21), col(0).ptPixels)
                ' Marker 1 was never changed, so it keeps the crosshair type of a new marker.
                Assert.Equal(clsMarkerConfig.MARKER_TYPE.crosshair, col(0).MarkerType)
                Assert.Equal(New Point(30.5, 40.25), col(1).ptPixels)
                Assert.Equal(clsMarkerConfig.MARKER_TYPE.circle, col(1).MarkerType)
                Assert.Empty(t.GetcolAnnotations(4, Template))

                ' Kept, though not drawn while the template lacks marker 7.
                Assert.Equal(New Point(50, 60), t.GetDigitisedPoint(3, 7))
                ' Frame 4 has no clicks, so the lookup yields Nothing.
                Assert.Null(t.GetDigitisedPoint(4, 1))
            Next
        Finally
            Directory.Delete(Folder, True)
        End Try
    End Sub

End Class
