Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Classifications
Imports Lorrevan.Prototypes
Imports Simplebim.Prototypes

''' <summary>
''' Each test works on a fresh model whose groups are added directly. The assertions compare group
''' names in the order the groups were added.
''' </summary>
Public Class GroupToolTests

    Private ReadOnly _model As New Model(New Cube)

    Private Function GroupNames() As String()
        Return _model.Groups.Select(Function(g) g.Name).ToArray()
    End Function

    <Fact>
    Public Sub TrimGroupNameRemovesThePatternFromTheGroupsOfTheClassification()
        Dim root = _model.Cube.Classifications.Add("Belritro.org", "Belritro.org")
        ' The assemblies classification sits under the root Belritro.org classification, and its
        ' Definition is what marks it as element assemblies.
        Dim assemblies = _model.Cube.Classifications.Add("EA", "Element assemblies", root)
        assemblies.Metadata.SetItem("Definition", "Belritro.orgIfcElementAssembly")
        For Each name In {"AS-101", "AS-102", "B-7"}
            _model.Groups.Add(name, RowGroupType.Manual, assemblies)
        Next
        ' AS-9 matches the pattern but belongs to another classification, which makes it the
        ' control case.
        _model.Groups.Add("AS-9", RowGroupType.Manual, _model.Cube.Classifications.Add("%33", "File"))

        Dim tool As New ToolTrimGroupName
        ' GroupPattern is a regular expression; "^AS-" removes the prefix only where a name starts
        ' with it.
        tool.Configuration.Add("GroupPattern", "^AS-")
        tool.Apply(New ModelView(_model))

        ' AS-101 and AS-102 lose the prefix, and B-7 does not match and stays. AS-9 also stays,
        ' because its group is under File.
        Assert.Equal({"101", "102", "B-7", "AS-9"}, GroupNames())
    End Sub

    <Fact>
    Public Sub GroupRenameRenamesTheGroupsOfTheClassificationWithTheName()
        Dim files = _model.Cube.Classifications.Add("%33", "File")
        For Each name In {"Old", "old", "Other"}
            _model.Groups.Add(name, RowGroupType.Manual, files)
        Next

        Dim tool As New toolGroupRename
        ' object_name is matched without regard to case: "OLD" renames both "Old" and "old", but
        ' not "Other".
        tool.Configuration.Add("object_name", "OLD")
        tool.Configuration.Add("new_name", "New")
        tool.Apply(New ModelView(_model))

        Assert.Equal({"New", "New", "Other"}, GroupNames())
        ' ModelChanged reports that the run renamed groups.
        Assert.True(tool.ModelChanged)
    End Sub

    <Fact>
    Public Sub ResolverFindsBuiltInNamesInAnyCaseAndCustomNamesByDefinition()
        Dim cube = _model.Cube
        Dim file = cube.Classifications.Add("%33", "File")
        Dim hvac = cube.Classifications.Add("%40,280,0,0", "HVAC")
        Dim root = cube.Classifications.Add("Belritro.org", "Belritro.org")
        Dim walls = cube.Classifications.Add("W", "Walls", cube.Classifications.Add("B", "Building", root))
        walls.Metadata.SetItem("Definition", "Belritro.orgIfcWall")

        ' Built-in classifications resolve by name in any case: "file" finds the one keyed "%33",
        ' and "Hvac" finds the HVAC one.
        Assert.Same(file, ClassificationResolver.ResolveClassification("file", cube))
        Assert.Same(hvac, ClassificationResolver.ResolveClassification("Hvac", cube))
        ' A custom classification is found by its full Definition or, as "IFCWALL" shows, by the
        ' part after the root name, in any case.
        Assert.Same(walls, ClassificationResolver.ResolveClassification("Belritro.orgIfcWall", cube))
        Assert.Same(walls, ClassificationResolver.ResolveClassification("IFCWALL", cube))
        ' No classification has a Definition for IfcSlab, so the result is Nothing.
        Assert.Null(ClassificationResolver.ResolveClassification("IfcSlab", cube))
    End Sub

End Class
