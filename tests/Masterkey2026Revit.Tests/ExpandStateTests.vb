Imports Masterkey2026Revit

Public Class ExpandStateTests

    ''' <summary>
    ''' Snap files go to the real local application data folder of the user running the tests.
    ''' </summary>
    Private Shared ReadOnly CacheFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Dortedex\MK3\Cache\"

    ''' <summary>
    ''' Writes json as &lt;specGuid&gt;.snap in the cache and hands back specGuid, so a call can
    ''' pass it straight to GetTreeViewExpandData.
    ''' </summary>
    Private Shared Function Snap(specGuid As String, json As String) As String
        Directory.CreateDirectory(CacheFolder)
        File.WriteAllText(CacheFolder & specGuid & ".snap", json)
        Return specGuid
    End Function

    <Fact>
    Public Sub ExpandedNodesAtEveryDepthUnderExpandedParents()
        ' A2 is collapsed, so its expanded child A2 1.1 is expected to be left out; B is collapsed
        ' with null SubNodes.
        Dim json = "[{""Number"":""A"",""Title"":""A Site"",""IsExpanded"":true,""SubNodes"":[" &
                   "{""Number"":""A1"",""Title"":""A1 Demolition"",""IsExpanded"":true,""SubNodes"":[{""Number"":""A1 7.12"",""Title"":""A1 7.12 Walls"",""IsExpanded"":true,""SubNodes"":[]}]}," &
                   "{""Number"":""A2"",""Title"":""A2 Earthworks"",""IsExpanded"":false,""SubNodes"":[{""Number"":""A2 1.1"",""Title"":""A2 1.1 Fill"",""IsExpanded"":true,""SubNodes"":[]}]}]}," &
                   "{""Number"":""B"",""Title"":""B Structure"",""IsExpanded"":false,""SubNodes"":null}]"

        Dim expanded = New MKJsonUtils().GetTreeViewExpandData(Snap("expand-test", json))

        ' Order is parent before child: A, then A1, then A1 7.12.
        Assert.Equal({"A", "A1", "A1 7.12"}, expanded.Select(Function(n) n.Number))
        Assert.Equal("A1 7.12 Walls", expanded(2).Title)
    End Sub

    <Fact>
    Public Sub MissingOrMalformedSnapFileGivesNothing()
        Dim utils As New MKJsonUtils()
        Assert.Null(utils.GetTreeViewExpandData("no-such-spec"))
        Assert.Null(utils.GetTreeViewExpandData(Snap("malformed-test", "{ not a tree")))
        ' An entry without Number is expected to count as malformed too.
        Assert.Null(utils.GetTreeViewExpandData(Snap("no-number-test", "[{""Title"":""A"",""IsExpanded"":true}]")))
    End Sub

End Class
