Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports Licensing
Imports Simplebim.Prototypes
Imports HostVersion = Belritro.Simplebim.Developer.Core.Version

''' <summary>
''' Duct A reaches the HVAC system S, and through it product B (visible, with geometry) and product
''' C (no geometry); it also reaches the window system W, and through it product D.
''' </summary>
Public Class PaletteTests
    Implements IDisposable

    ''' <summary>
    ''' Each test builds a fresh model with a single "Objects" table, and AddRow puts every row
    ''' there, including the helper rows made by AddSystem.
    ''' </summary>
    Private ReadOnly _model As New Model(New Cube)
    Private ReadOnly _objects As Table = _model.Tables.Add(_model.Cube.Identities.Add("Objects", "Objects"))
    ''' <summary>
    ''' This palette's visible objects and selection act as the 3D palette that the player and the
    ''' selector read and change.
    ''' </summary>
    Private ReadOnly _palette3D As New palette3DBase
    Private ReadOnly _player As SingleModelPlayer
    Private ReadOnly _control As controlHVACSubSystemSelector
    ''' <summary>
    ''' The form hosting the selector is shown in the constructor and disposed in Dispose.
    ''' </summary>
    Private ReadOnly _window As New Windows.Forms.Form

    Public Sub New()
        ' Only A, B and D get reference geometry; C and every helper row built by AddSystem get
        ' none.
        Dim a = AddRow("A", True)
        Dim b = AddRow("B", True)
        Dim c = AddRow("C", False)
        Dim d = AddRow("D", True)
        ' A's MEPReferencedDistributionItems list holds two distribution items: the hvac one leads
        ' on to B and C, and the window one leads to D.
        SetReferences(a, "MEPReferencedDistributionItems", AddSystem("copredhvac.DistributionSystem", b, c), AddSystem("copredwind.DistributionSystem", d))

        Dim view As New ModelView(_model)
        ' Only rows with reference geometry become visible, so A, B and D are visible and C is
        ' not.
        _palette3D.VisibleObjects.AddRange(view.InScopeRows.Where(Function(r) r.HasReferenceGeometry))
        _player = New SingleModelPlayer(view)
        ' The 3D palette is registered with the player before the selector palette receives the
        ' player.
        _player.AddPaletteInstance(New Guid(Constants.Palette3D), _palette3D)

        Dim palette As New paletteHVACSubSystemSelector
        palette.SetPlayer(_player)
        _control = DirectCast(palette.UserControl, controlHVACSubSystemSelector)
        _window.Controls.Add(_control)
        _window.Show()
        ' Every test starts with the selector switched on;
        ' OptionsChooseTheSystemsAndObjectsThatAreFollowed switches it off and on again.
        _control.UltraCheckEditorOn.Checked = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _window.Dispose()
    End Sub

    ''' <summary>
    ''' Asks for an identity and column on each call, including names already added, such as "Name"
    ''' for every row.
    ''' </summary>
    Private Function Column(name As String, type As ColumnType) As ColumnBase
        Return _objects.Columns.Add(_model.Cube.Identities.Add(name, name), type)
    End Function

    Private Function AddRow(name As String, withGeometry As Boolean) As Row
        Dim row = _objects.Rows.Add()
        row.Cells.Add(Column("Name", ColumnType.String).Key, name)
        ' A row with geometry gets an actor with a default bounding box and node.
        If withGeometry Then _model.ReferenceGeometry3D.Actors.Add(row, New AABB, New Geometry3DNode)
        Return row
    End Function

    ''' <summary>
    ''' Stores a single reference, whereas SetReferences stores a ReferenceValueList even for one
    ''' target.
    ''' </summary>
    Private Sub SetReference(row As Row, name As String, target As Row)
        row.Cells.Add(Column(name, ColumnType.Reference).Key, target.Reference)
    End Sub

    Private Sub SetReferences(row As Row, name As String, ParamArray targets As Row())
        Dim list As New ReferenceValueList
        list.AddRange(targets.Select(Function(t) t.Reference))
        row.Cells.Add(Column(name, ColumnType.Reference).Key, list)
    End Sub

    ''' <summary>
    ''' A distribution item of a system with the designator, whose products are the given rows.
    ''' </summary>
    Private Function AddSystem(designator As String, ParamArray products As Row()) As Row
        Dim item = AddRow("item", False)
        Dim system = AddRow("system", False)
        Dim assignment = AddRow("assignment", False)
        Dim identified = AddRow("identified", False)
        ' The chain runs item to system to assignment to identified to one join per product, then
        ' from each join to its product.
        SetReference(item, "SystemTypeRelationship", system)
        ' The designator sits on the system row, not on the item that is returned.
        system.Cells.Add(Column("ReferenceDesignatorLong", ColumnType.String).Key, designator)
        SetReferences(system, "MEPGroupRelationship", assignment)
        SetReference(assignment, "MEPHasAssignmentsRelationship", identified)
        Dim joins = products.Select(Function(p) AddRow("join", False)).ToArray()
        SetReferences(identified, "MEPIdentifiedObjectRelationship", joins)
        ' Joins and products are paired by index; for (B, C), join 0 points to B and join 1 points
        ' to C.
        For index = 0 To products.Length - 1
            SetReference(joins(index), "MEPAssignedToGroupRelationship", products(index))
        Next
        Return item
    End Function

    ''' <summary>
    ''' The user selects A in the 3D palette; gives the names of the palette's selection after.
    ''' </summary>
    Private Function SelectA() As String()
        _palette3D.Selection.Clear()
        ' The first in-scope row is expected to be A, the first row added.
        _palette3D.Selection.Add(_player.ActiveModelView.ModelView.InScopeRows(0))
        _player.SetRowViewSelection(_palette3D.Selection)
        ' The names are read after SetRowViewSelection, so they show the selection as the selector
        ' left it.
        Return _palette3D.Selection.Select(Function(r) CStr(r.Cells("Name").Value)).ToArray()
    End Function

    <Fact>
    Public Sub SelectionFollowsTheDistributionSystemOfTheSelectedObject()
        ' With the defaults, selecting A adds the hvac system's products B and C, and the player
        ' sends exactly one message.
        Assert.Equal({"A", "B", "C"}, SelectA())
        Assert.Equal({"MessageFromApplication: CheckAddonStillDisabled"}, _player.SentMessages)
    End Sub

    <Fact>
    Public Sub OptionsChooseTheSystemsAndObjectsThatAreFollowed()
        ' With objects without geometry excluded, C drops out.
        _control.UltraCheckEditorSelectObjNoGeometry.Checked = False
        Assert.Equal({"A", "B"}, SelectA())

        ' Direction index 1 follows the window system instead, giving D.
        _control.UltraOptionSetDirection.CheckedIndex = 1
        Assert.Equal({"A", "D"}, SelectA())

        ' With the selector off, the selection stays A alone, and the last message sent is
        ' DisableAddOn.
        _control.UltraCheckEditorOn.Checked = False
        Assert.Equal({"A"}, SelectA())
        Assert.Equal("MessageFromApplication: DisableAddOn", _player.SentMessages.Last())

        _control.UltraCheckEditorOn.Checked = True
        _model.Tables.Add(_model.Cube.Identities.Add("MEPSPACETABLE", "MEPSPACETABLE"))
        ' The shown messages are cleared so that the count below covers only this selection, made
        ' after the MEPSPACETABLE table is added.
        Messages.Shown.Clear()
        Assert.Equal({"A"}, SelectA())
        Assert.Equal(1, Messages.Shown.Count)
    End Sub

    <Fact>
    Public Sub VersionCheckPassesUpToTheRunningVersion()
        Assert.True(LicenseChecker.CheckVersionCompatibility(New HostVersion(0, 1, 0, 0), "Prototypes", True))
        Assert.False(LicenseChecker.CheckVersionCompatibility(New HostVersion(999, 0, 0, 0), "Prototypes", True))
    End Sub

End Class
