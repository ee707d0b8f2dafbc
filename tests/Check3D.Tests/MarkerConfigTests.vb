Public Class MarkerConfigTests

    ''' <summary>
    ''' IDs from 1, UpdateMarker by ID, no reuse of a live ID after a removal, and a save / load
    ''' round trip through the marker-template folder.
    ''' </summary>
    <Fact>
    Public Sub Template_KeepsDistinctIDs_UpdatesByID_AndSurvivesSaveAndLoad()
        Dim Template As New clsMarkerConfig
        Template.AddNewMarker()
        Template.AddNewMarker()
        Template.AddNewMarker()
        Assert.Equal({1, 2, 3}, Template.Markers.Select(Function(m) m.ID))

        Dim Knee As clsMarkerConfig.MARKER = Template.Marker(2)
        Knee.label = "Knee"
        Knee.markerType = clsMarkerConfig.MARKER_TYPE.circle
        Template.UpdateMarker(Knee)
        Assert.Equal({"Marker 1", "Knee", "Marker 3"}, Template.Markers.Select(Function(m) m.label))
        Assert.Equal(clsMarkerConfig.MARKER_TYPE.crosshair, Template.Marker(3).markerType)

        ' With ID 1 gone, two markers remain (2 and 3): the new one must not be 3 again.
        Template.Markers.RemoveAt(0)
        Template.AddNewMarker()
        Assert.Equal({2, 3, 4}, Template.Markers.Select(Function(m) m.ID))
        Assert.Equal(0, Template.Marker(1).ID)

        ' A temporary folder stands for the marker-template folder.
        Dim Folder As String = TempFolder()
        Try
            Template.SaveXML(Folder)
            Assert.True(clsMarkerConfig.IsMarkerTemplateOnMachine(Template.UniqueID, Folder))
            Assert.False(clsMarkerConfig.IsMarkerTemplateOnMachine("NoSuchTemplate", Folder))

            Dim Loaded As clsMarkerConfig = clsMarkerConfig.LoadXML(Path.Combine(Folder, Template.UniqueID & ".xml"))
            Assert.Equal(Template.UniqueID, Loaded.UniqueID)
            Assert.Equal(Template.Markers, Loaded.Markers)
        Finally
            Directory.Delete(Folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Size_ChangedOnOneSide_LeavesTheOtherAlone()
        Dim m As New clsMarkerConfig.MARKER(1, "Hip", clsMarkerConfig.MARKER_TYPE.circle, 10, 12, "Red")
        m.Size(1) += 1
        Assert.Equal(10.0F, m.Size(0))
        Assert.Equal(13.0F, m.markerSizeRight)
        m.Size(0) -= 2
        Assert.Equal(8.0F, m.markerSizeLeft)
        Assert.Equal(13.0F, m.Size(1))
    End Sub

End Class
