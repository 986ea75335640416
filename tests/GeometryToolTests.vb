Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Belritro.Simplebim.Developer.Core.Units
Imports Lorrevan.Prototypes
Imports Simplebim.Prototypes

''' <summary>
''' Each test builds its own model with one table named Elements. AddRow and AddProduct attach
''' reference geometry or IFC products to rows, so the appearance, weight and geometry-information
''' tools have something to read.
''' </summary>
Public Class GeometryToolTests

    Private ReadOnly _model As New Model(New Cube)
    Private ReadOnly _table As Table = _model.Tables.Add(_model.Cube.Identities.Add("Elements", "Elements"))

    ''' <summary>
    ''' A row with one actor whose leaves have the given colours, all with the given transparencies.
    ''' </summary>
    Private Function AddRow(colors As Color(), ParamArray transparencies As Double()) As Row
        Dim row = _table.Rows.Add()
        Dim top As New Geometry3DNode
        ' transparencies is read by the same index as colors, so it needs one entry per colour.
        For index = 0 To colors.Length - 1
            top.Children.Add(New Geometry3DLeafNode(colors(index), New Transparency(transparencies(index))))
        Next
        ' With no colours, no actor is added, so such a row has no geometry at all. AddRow({})
        ' needs no transparencies because the loop does not run.
        If colors.Length > 0 Then _model.ReferenceGeometry3D.Actors.Add(row, New AABB, top)
        Return row
    End Function

    ''' <summary>
    ''' The value of the row's cell in the named column; a measure gives its number.
    ''' </summary>
    Private Function CellOf(row As Row, columnName As String) As Object
        Dim column As ColumnBase = Nothing
        ' A column that the tool never created gives Nothing, so a test can ask for it without
        ' failing.
        If Not _table.TryGetColumn(columnName, column) Then Return Nothing
        Dim value = row.Cells(column.Key).Value
        ' MeasureValue cells are unwrapped so that numbers compare against plain literals such as
        ' 75 or 2355.
        Return If(TypeOf value Is MeasureValue, DirectCast(value, MeasureValue).Value, value)
    End Function

    <Fact>
    Public Sub AppearanceIsWrittenForRowsWhoseLeavesAgree()
        ' Both leaves agree on the colour and on a transparency of 0.25.
        Dim orange = AddRow({Color.FromArgb(255, 128, 0), Color.FromArgb(255, 128, 0)}, 0.25, 0.25)
        Dim none = AddRow({})
        Dim tool As New toolAddAppearanceInformation
        tool.Apply(New ModelView(_model))
        _model.SuspendEvents(True)
        ' This second run starts with events already suspended by the test. The model is still
        ' suspended afterwards, so the tool leaves a suspension it did not start in place, and the
        ' column count of 2 shows that the second run adds no columns.
        tool.Apply(New ModelView(_model))

        ' The colour is written as "(R,G,B)". The transparency of 0.25 shared by both leaves is
        ' recorded as 75 in AppearanceRed.
        Assert.Equal("(255,128,0)", CellOf(orange, "Appearance"))
        Assert.Equal(75, CellOf(orange, "AppearanceRed"))
        ' The row without an actor gets neither cell.
        Assert.Null(CellOf(none, "Appearance"))
        Assert.Null(CellOf(none, "AppearanceRed"))
        Assert.Equal(2, _table.Columns.Count)
        Assert.True(_model.IsSuspendedEvents)
    End Sub

    <Fact>
    Public Sub MixedColourOrTransparencyRemovesThatCell()
        ' The colours differ but the transparencies agree.
        Dim redAndBlue = AddRow({Color.Red, Color.Blue}, 0.25, 0.25)
        ' The colour agrees, but the transparencies (0 and 0.5) differ.
        Dim clearAndDim = AddRow({Color.Red, Color.Red}, 0, 0.5)
        Call New toolAddAppearanceInformation().Apply(New ModelView(_model))

        ' Each cell is decided on its own: differing colours clear only Appearance, and differing
        ' transparencies clear only AppearanceRed.
        Assert.Null(CellOf(redAndBlue, "Appearance"))
        Assert.Equal(75, CellOf(redAndBlue, "AppearanceRed"))
        Assert.Equal("(255,0,0)", CellOf(clearAndDim, "Appearance"))
        Assert.Null(CellOf(clearAndDim, "AppearanceRed"))
        ' Without a suspension made beforehand, the tool ends with events not suspended.
        Assert.False(_model.IsSuspendedEvents)
    End Sub

    <Fact>
    Public Sub WeightIsTheBoundingBoxVolumeTimesTheDensityOfSteel()
        ' Box sizes are read in millimetres here.
        _model.ReferenceGeometry3D.LengthUnit = New LengthUnit(DimensionalUnitName.Millimeter)
        Dim one = _table.Rows.Add()
        Dim two = _table.Rows.Add()
        Dim none = _table.Rows.Add()
        ' Row two gets two actors with the same box; row none gets no actor.
        For Each row In {one, two, two}
            ' 2000 × 300 × 500 mm is 2 × 0.3 × 0.5 = 0.3 m³ per box.
            _model.ReferenceGeometry3D.Actors.Add(row, New AABB(0, 0, 0, 2000, 300, 500), New Geometry3DNode)
        Next
        Call New toolWeightWatcher().Apply(New ModelView(_model))

        ' 0.3 m³ giving 2355 means a density of 7850 per cubic metre. Two boxes give 4710, so the
        ' volumes of a row's actors are added. Results are compared to 6 decimal places.
        Assert.Equal(2355, CDbl(CellOf(one, "2. Calculate Weight")), 6)
        Assert.Equal(4710, CDbl(CellOf(two, "2. Calculate Weight")), 6)
        ' A row without actors gets no weight cell.
        Assert.Null(CellOf(none, "2. Calculate Weight"))
    End Sub

    ''' <summary>
    ''' A product row of the table whose representation identified "Body" holds the item.
    ''' </summary>
    Private Function AddProduct(item As IfcRepresentationItem) As Row
        Dim row = _table.Rows.Add()
        Dim body As New IfcRepresentation With {.RepresentationIdentifier = "Body"}
        body.Items.Add(item)
        ' The product is built on the row itself, and its representation list then receives the
        ' Body representation holding the one item.
        Dim product As New IFC4.Models.Ifc4.IfcElementAssembly(row) With {.Representation = New IfcProductRepresentation}
        product.Representation.Representations.Add(body)
        Return row
    End Function

    Private Function CellsOf(row As Row, ParamArray columnNames As String()) As Object()
        ' Each short name maps to the column "Add <name> Information", in the order given.
        Return columnNames.Select(Function(c) CellOf(row, $"Add {c} Information")).ToArray()
    End Function

    Private Sub ClassifyAsProducts()
        ' The tool writes only to tables that carry the IFC4 "Products" classification. In the
        ' next test, a run made before this is called adds no column at all.
        _table.Classifications.Add(DC.Classifications.GetClassification(IFC4.Classifications.GetInheritanceHierarchyKey("Products"), _model.Cube))
    End Sub

    <Fact>
    Public Sub GeometryInformationDescribesSolidProfileAndRepresentation()
        Dim rectangle As New IfcRectangleProfileDef With {.ProfileName = "R200x100", .XDim = 200, .YDim = 100}
        Dim extruded = AddProduct(New IfcExtrudedAreaSolid With {.SweptArea = rectangle})
        ' This mapped representation has no identifier of its own.
        Dim mappedBody As New IfcRepresentation
        mappedBody.Items.Add(New IfcExtrudedAreaSolid With {.SweptArea = rectangle})
        Dim mapped = AddProduct(New IfcMappedItem With {.MappingSource = New IfcRepresentationMap With {.MappedRepresentation = mappedBody}})
        Dim ishape As New IfcIShapeProfileDef With {.ProfileName = "IPE200", .OverallWidth = 100, .OverallDepth = 200, .WebThickness = 5.6, .FlangeThickness = 8.5, .FilletRadius = 12, .FlangeSlope = 0.1}
        ' A clipping result whose first operand is an extrusion of an I-shape profile.
        Dim clipped = AddProduct(New IfcBooleanClippingResult With {.FirstOperand = New IfcExtrudedAreaSolid With {.SweptArea = ishape}})
        Dim brep = AddProduct(New IfcFacetedBrep)
        Dim unclassified = New ModelView(_model)
        ' This run comes before the table is classified, so no column appears.
        Call New toolAddGeometryInformation().Apply(unclassified)
        Assert.Empty(_table.Columns)

        ClassifyAsProducts()
        Call New toolAddGeometryInformation().Apply(New ModelView(_model))

        ' For a plain extrusion, the outer name is the kind of solid. The profile name and type
        ' come from the swept area, and X_DIM and Y_DIM are its XDim and YDim as doubles.
        Assert.Equal(New Object() {"EXTRUDED_AREA_SOLID", "R200x100", "RECTANGLE", 200.0, 100.0, "Body"}, CellsOf(extruded, "OUTER_PROFILE_NAME", "PROFILE_NAME", "PROFILE_TYPE", "X_DIM", "Y_DIM", "REPRESENTATION_IDENTIFIER"))
        ' A mapped item takes the identifier of the product's Body representation with " (MAPPED)"
        ' appended.
        Assert.Equal("Body (MAPPED)", CellsOf(mapped, "REPRESENTATION_IDENTIFIER")(0))
        ' A clipping result is named as the outer solid, while the profile type and dimensions
        ' come from the extrusion in its first operand. FlangeEdgeRadius is never set, so
        ' FLG_EDGE_RADIUS stays empty. Column names such as WEB_THKNESS are spelled as the tool
        ' writes them.
        Assert.Equal(New Object() {"BOOLEAN_CLIPPING_RESULT", "I_SHAPE", 100.0, 200.0, 5.6, 8.5, 12.0, Nothing, 0.1}, CellsOf(clipped, "OUTER_PROFILE_NAME", "PROFILE_TYPE", "OVERALL_WIDTH", "OVERALL_DEPTH", "WEB_THKNESS", "FLG_THKNESS", "FILLET_RADIUS", "FLG_EDGE_RADIUS", "FLG_SLOPE"))
        ' A faceted brep has no profile, so PROFILE_TYPE stays empty, while the identifier is
        ' still written.
        Assert.Equal(New Object() {"FACETED_BREP", Nothing, "Body"}, CellsOf(brep, "OUTER_PROFILE_NAME", "PROFILE_TYPE", "REPRESENTATION_IDENTIFIER"))
    End Sub

    <Fact>
    Public Sub SubtypeProfileAndClippingWithoutExtrusionAreLabelledAsSuch()
        ClassifyAsProducts()
        ' In IFC4, the rounded rectangle profile is a subtype of the rectangle profile.
        Dim rounded = AddProduct(New IfcExtrudedAreaSolid With {.SweptArea = New IfcRoundedRectangleProfileDef With {.XDim = 300, .YDim = 200, .RoundingRadius = 10}})
        Dim clipped = AddProduct(New IfcBooleanClippingResult With {.FirstOperand = New IfcFacetedBrep})
        Call New toolAddGeometryInformation().Apply(New ModelView(_model))

        ' The subtype is reported under its own type, ROUNDED_RECTANGLE, with its extra radius.
        ' The unnamed profile leaves PROFILE_NAME empty.
        Assert.Equal(New Object() {"ROUNDED_RECTANGLE", Nothing, 300.0, 200.0, 10.0}, CellsOf(rounded, "PROFILE_TYPE", "PROFILE_NAME", "X_DIM", "Y_DIM", "ROUNDING_RADIUS"))
        ' A clipping result whose first operand is not an extrusion gets the _WITHOUT_PROFILE
        ' suffix and no profile type.
        Assert.Equal(New Object() {"BOOLEAN_CLIPPING_RESULT_WITHOUT_PROFILE", Nothing, "Body"}, CellsOf(clipped, "OUTER_PROFILE_NAME", "PROFILE_TYPE", "REPRESENTATION_IDENTIFIER"))
    End Sub

End Class
