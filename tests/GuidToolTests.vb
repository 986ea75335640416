Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports Lorrevan.Prototypes
Imports Simplebim.Prototypes

''' <summary>
''' Three rows with geometry and GUIDs, one with a GUID but no geometry, and a table without the
''' identifier column.
''' </summary>
Public Class GuidToolTests
    Implements IDisposable

    ''' <summary>
    ''' These are the GUIDs of the rows that get geometry. The constructor adds a fourth GUID on a
    ''' row without geometry.
    ''' </summary>
    Private ReadOnly _guids As String() = {"0F8FAD5B-D9CB-469F-A165-70867728950E", "7C9E6679-7425-40DE-944B-E07FC1F90AE7", "C9A646D3-9C61-4CB7-BFCD-EE2522C8F633"}
    ''' <summary>
    ''' GetTempFileName creates an empty file, so a run that writes nothing leaves it empty. Dispose
    ''' deletes it after each test.
    ''' </summary>
    Private ReadOnly _file As String = IO.Path.GetTempFileName()
    Private ReadOnly _view As ModelView

    Public Sub New()
        Dim model As New Model(New Cube)
        Dim objects = model.Tables.Add(model.Cube.Identities.Add("Objects", "Objects"))
        ' GUIDs are stored in the built-in user-defined identifier column, which is the column the
        ' save and load tools work through.
        Dim column = objects.Columns.Add(model.Cube.Identities(BuiltinIdentity.UserDefinedIdentifier), ColumnType.String)
        For Each guid In _guids.Concat({"3F2504E0-4F89-11D3-9A0C-0305E82C3301"})
            Dim row = objects.Rows.Add()
            row.Cells.Add(column.Key, guid)
            ' Only the first three rows get an actor.
            If _guids.Contains(guid) Then model.ReferenceGeometry3D.Actors.Add(row, New AABB, New Geometry3DNode)
        Next
        Dim other = model.Tables.Add(model.Cube.Identities.Add("Other", "Other"))
        ' The Other table has a row with geometry but no identifier column, so it adds no GUID.
        model.ReferenceGeometry3D.Actors.Add(other.Rows.Add(), New AABB, New Geometry3DNode)

        _view = New ModelView(model)
        ' The select action changes the selection of Broker.ModelPlayer, so a player over this
        ' view is installed for each test.
        Broker.ModelPlayer = New SingleModelPlayer(_view)
        ' The three report lists are shared through Application, so they are cleared before every
        ' test.
        Application.ReportedErrors.Clear()
        Application.ReportedWarnings.Clear()
        Application.ReportedInformation.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(_file)
    End Sub

    Private Function States() As IncludeExcludeState()
        ' Gives the states of the Objects rows in the order the constructor added them.
        Return _view.InScopeTables("Objects").InScopeRows.Select(Function(r) r.IncludeExcludeState).ToArray()
    End Function

    Private Function LoadTool(action As String) As toolLoadGuids
        Dim tool As New toolLoadGuids
        tool.Configuration.Add("Guids")
        tool.Configuration.Add("FileName", _file)
        tool.Configuration.Add("Action", action)
        Return tool
    End Function

    <Fact>
    Public Sub SaveWritesTheGuidsOfTheRowsWithGeometry()
        Dim tool As New toolSaveGuids
        tool.Configuration.Add("Silent")
        tool.Configuration.Add("FileName", _file)
        tool.Apply(_view)

        ' Only rows that have both geometry and an identifier count. The three GUIDs are joined
        ' with newlines and no trailing newline, and the information message gives that count.
        Assert.Equal(String.Join(Environment.NewLine, _guids), IO.File.ReadAllText(_file))
        Assert.Equal({"3 guids are saved to " & _file}, Application.ReportedInformation)
    End Sub

    <Fact>
    Public Sub LoadClassifiesOrSelectsTheRowsOfTheSavedGuids()
        Dim save As New toolSaveGuids
        ' Automatic is used here instead of Silent, and the file it writes is then loaded back.
        save.Configuration.Add("Automatic")
        save.Configuration.Add("FileName", _file)
        save.Apply(_view)

        LoadTool("exclude").Apply(_view)
        ' Exclude marks the three matched rows Excluded and leaves the row without geometry
        ' NotDecidedYet.
        Assert.Equal({IncludeExcludeState.Excluded, IncludeExcludeState.Excluded, IncludeExcludeState.Excluded, IncludeExcludeState.NotDecidedYet}, States())
        Assert.Equal("3 rows found, action exclude.", Application.ReportedInformation.Last())

        LoadTool("select").Apply(_view)
        ' Select makes the player's selection exactly the first three rows, in order.
        Assert.Equal(_view.InScopeTables("Objects").InScopeRows.Take(3), Broker.ModelPlayer.RowViewSelection)
    End Sub

    <Fact>
    Public Sub MissingFileNameFileWithoutGuidsAndUnknownActionChangeNothing()
        Dim save As New toolSaveGuids
        save.Configuration.Add("Silent")
        ' Without a FileName, the save reports an error and writes nothing, so the temporary file
        ' is still empty.
        save.Apply(_view)
        Assert.Equal({"Save selected row combined Guids: file name is not configured."}, Application.ReportedErrors)
        Assert.Equal(String.Empty, IO.File.ReadAllText(_file))

        IO.File.WriteAllText(_file, "no identifiers here")
        LoadTool("exclude").Apply(_view)
        ' A file with no GUID text gives a warning and no information message, so no action runs.
        Assert.Equal({"No guids found in the input file " & _file}, Application.ReportedWarnings)
        Assert.Empty(Application.ReportedInformation)

        IO.File.WriteAllText(_file, _guids(0))
        LoadTool("hide").Apply(_view)
        Assert.All(States(), Sub(s) Assert.Equal(IncludeExcludeState.NotDecidedYet, s))
        ' An unknown action still reports how many rows were found, but it changes no state.
        Assert.Equal({"1 rows found, action hide."}, Application.ReportedInformation)
    End Sub

End Class
