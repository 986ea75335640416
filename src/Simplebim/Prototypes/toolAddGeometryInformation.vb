' Adds geometry description cells to each in-scope row of tables classified under the IFC
' "Products" hierarchy. Apply walks each product's representations and items, resolving mapped
' items into the items of their mapped representation. It labels the first recognised solid kind
' in OUTER_PROFILE_NAME. For extruded and clipped solids, it copies the profile's type and
' dimensions through AddProfileInformationToRow. It also records which representation supplied the
' data. Columns are found or created on demand by the Get*Property helpers, which share
' GetIdentity. RemoveOrSetCellValue removes a cell instead of writing an empty value. Model events
' stay suspended for the whole run.
#Region "Imports"

Imports Belritro.Simplebim
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Common
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace Simplebim.Prototypes
''' <summary>
''' Template module that the host calls through ITemplateModule2. Apply does all the work; the
''' property getters only return fixed values or licence results.
''' </summary>
Public Class toolAddGeometryInformation
    Implements ITemplateModule2

    Private _includeChildren As Boolean
    Private _random As Random

    Public ReadOnly Property Guid As Guid Implements ITemplateModule2.Guid
        Get
            ' A new Guid is built from the same literal on every call, so the module's identity
            ' stays constant.
            Return New Guid("8D43C370-C903-4C3B-9379-CA616170E252")
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ITemplateModule2.Name
        Get
            Return "Add Geometry Information"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ITemplateModule2.Description
        Get
            Return "Add Geometry Information"
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements ITemplateModule2.Enabled
        Get
            Dim bEnabled As Boolean = True
            ' The module is enabled only when both licence checks return True: first the
            ' release-date check, then the version-compatibility check. If the date check fails,
            ' the version check is never made.
            If Licensing.LicenseChecker.IsLicenseDateValid(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetReleaseDate(), Name, bEnabled) Then
                If Licensing.LicenseChecker.CheckVersionCompatibility(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetVersion(), Name, bEnabled) Then Return True
                Return False
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reported as not undoable, even though Apply writes and removes cells directly on the model.
    ''' </summary>
    Public ReadOnly Property IsUndoable As Boolean Implements ITemplateModule2.IsUndoable
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No former names are reported; the host receives Nothing rather than an empty collection.
    ''' </summary>
    Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements ITemplateModule2.OldNames
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Registers a new identity for a generated column, with "Add {label} Information" as its name
    ''' and "Virtual Objects" as its group. For example, label X_DIM gives "Add X_DIM Information"
    ''' and the metadata description "Add X_DIM". Callers reach this only after the table lookup has
    ''' failed.
    ''' </summary>
    Private Function GetIdentity(p_sIdentity As String, p_sName As String, p_cube As DataCube.Cube) As DataCube.Identification.IdentityBase
        Dim identity = p_cube.Identities.Add(p_sIdentity, $"Add {p_sName} Information", "Virtual Objects", Libraries.DC.Identities.GetBelritroIdenitificationSource(p_cube))

        With identity.Metadata
            .SetItem("Description", $"Add {p_sName}")
            .SetItem("Provider", "Belritro/Simplebim")
        End With

        Return identity
    End Function

    ''' <summary>
    ''' Returns the string column keyed by the label, creating it on the first request. Every later
    ''' call for the same label and table reuses that column, so the many per-row calls in Apply add
    ''' at most one column per label.
    ''' </summary>
    Private Function GetCommentsProperty(p_table As DataModel.Table, p_Label As String, p_modelView As ModelView) As DataModel.Columns.StringColumn
        Dim column As DataModel.ColumnBase = Nothing
        Dim columnView As ColumnView = Nothing

        ' The key is the label upper-cased with "CRS." removed, so "crs.profile_name" and
        ' "PROFILE_NAME" both give the key PROFILE_NAME. The labels passed in this module are
        ' already in that form.
        Dim propertyKey = p_Label.ToUpper.Replace("CRS.", "")

        ' An existing column with this key must be a StringColumn; otherwise the DirectCast throws
        ' InvalidCastException.
        If p_table.TryGetColumn(propertyKey, column) Then Return DirectCast(column, DataModel.Columns.StringColumn)

        Dim identity = GetIdentity(propertyKey, p_Label, p_table.Cube)
        column = p_table.Columns.Add(identity, DataModel.Columns.ColumnType.StringColumn, DataCube.AggregationType.None)

        ' A column that was just created is shown only if the model view has it in scope;
        ' otherwise it exists in the table but stays hidden.
        If p_modelView.TryGetInScopeColumn(column.Key, columnView) Then
            Editor.Core.Common.IncludeExcludeEngine.IncludeColumnView(columnView)
        End If

        ''for good measure, add the classification
        column.Classifications.Add(Libraries.DC.Classifications.GetClassification("Pset.COMMENT_PROPERTY", p_table.Cube))

        ' Only newly created columns reach this point, so the include step and the classification
        ' run once per column.
        Return DirectCast(column, DataModel.Columns.StringColumn)


    End Function

    ''' <summary>
    ''' Same find-or-create pattern as GetCommentsProperty, but it makes a Length measure column.
    ''' Profile types share keys such as X_DIM, WALL_THKNESS and DEPTH, so one column holds that
    ''' dimension for every profile type that has it.
    ''' </summary>
    Private Function GetLengthProperty(p_table As DataModel.Table, p_Label As String, p_modelView As ModelView) As DataModel.Columns.MeasureValueColumn

        Dim Column As DataModel.ColumnBase = Nothing
        Dim columnView As ColumnView = Nothing
        Dim propertyKey = p_Label.ToUpper.Replace("CRS.", "")

        ' The ColumnBase found is returned through an implicit conversion to MeasureValueColumn,
        ' so an existing non-measure column under this key fails at that conversion.
        If p_table.TryGetColumn(propertyKey, Column) Then Return Column

        Dim identity = GetIdentity(propertyKey, p_Label, p_table.Cube)
        ' The unit type fixes the column's quantity as length. Existing columns are returned as
        ' they are, whatever their unit.
        Column = p_table.Columns.Add(identity, UnitType.Length, AggregationType.None)

        If p_modelView.TryGetInScopeColumn(Column.Key, columnView) Then
            Editor.Core.Common.IncludeExcludeEngine.IncludeColumnView(columnView)
        End If

        ' New measure columns get the same comment-property classification as the string columns.
        Column.Classifications.Add(Libraries.DC.Classifications.GetClassification("Pset.COMMENT_PROPERTY", p_table.Cube))

        Return Column

    End Function

    ''' <summary>
    ''' Angle counterpart of GetLengthProperty, used only for the slope values. Because of the
    ''' shared find-or-create rule, a slope key must never also be requested as a length.
    ''' </summary>
    Private Function GetAngleProperty(p_table As DataModel.Table, p_Label As String, p_modelView As ModelView) As DataModel.Columns.MeasureValueColumn

        Dim Column As DataModel.ColumnBase = Nothing
        Dim ColumnView As DataModelView.ColumnView = Nothing
        Dim propertyKey = p_Label.ToUpper.Replace("CRS.", "")

        If p_table.TryGetColumn(propertyKey, Column) Then Return Column

        ' Identity creation is inlined here, but the column gets the same name and metadata as in
        ' the other two helpers.
        Column = p_table.Columns.Add(GetIdentity(propertyKey, p_Label, p_table.Cube), UnitType.PlaneAngle, AggregationType.None)

        If p_modelView.TryGetInScopeColumn(Column.Key, ColumnView) Then
            Editor.Core.Common.IncludeExcludeEngine.IncludeColumnView(ColumnView)
        End If

        Column.Classifications.Add(Libraries.DC.Classifications.GetClassification("Pset.COMMENT_PROPERTY", p_table.Cube))

        Return Column

    End Function


    ''' <summary>
    ''' Writes the string to the row, or removes the cell when there is nothing to write. A rerun
    ''' therefore clears a value that has become empty instead of leaving the old text.
    ''' </summary>
    Private Sub RemoveOrSetCellValue(p_row As DataModel.Row, p_column As DataModel.Columns.StringColumn, p_value As String)

        ' Null, empty and whitespace-only values all remove the cell; for example, a ProfileName
        ' of "  " leaves no PROFILE_NAME cell.
        If String.IsNullOrWhiteSpace(p_value) Then p_row.Cells.Remove(p_column.Key) : Exit Sub


        p_row.Cells.Add(p_column.Key, p_value)


    End Sub

    ''' <summary>
    ''' Measure overload: a missing (Nothing) value removes the cell, and any present value,
    ''' including 0, is stored as a MeasureValue.
    ''' </summary>
    Private Sub RemoveOrSetCellValue(p_row As DataModel.Row, p_column As DataModel.Columns.MeasureValueColumn, p_value As Double?)

        If Not p_value.HasValue Then
            p_row.Cells.Remove(p_column.Key)
        Else
            p_row.Cells.Add(p_column.Key, New MeasureValue(p_value.Value))
        End If

    End Sub

    ''' <summary>
    ''' Writes PROFILE_NAME, the dimension cells of the matched profile type and PROFILE_TYPE, then
    ''' returns True. It returns False for Nothing and for any profile type not listed. Only the
    ''' columns of the matched type are touched, so cells from a different earlier profile type are
    ''' not cleared.
    ''' </summary>
    Private Function AddProfileInformationToRow(p_row As DataModel.Row, p_profile As Libraries.IFC4.Models.Ifc4.IfcProfileDef, p_modelView As ModelView) As Boolean
        Dim labelKey As String = String.Empty
        ' A missing profile returns before any column is created, so a solid without a swept area
        ' leaves the row unchanged here.
        If p_profile Is Nothing Then Return False

        Dim Table = p_row.Table
        Dim labelColumn = GetCommentsProperty(Table, "PROFILE_NAME", p_modelView)

        ' PROFILE_NAME is written before the type is known, so an unlisted profile type still gets
        ' its name stored even though the function then returns False.
        RemoveOrSetCellValue(p_row, labelColumn, p_profile.ProfileName)

        Dim sColumn As DataModel.Columns.StringColumn = Nothing
        Dim Column As DataModel.Columns.MeasureValueColumn = Nothing

        ' The TypeOf tests form a first-match chain, so IFC4 subtypes must come before their
        ' supertypes. Rounded rectangle and rectangle hollow come before rectangle;
        ' arbitrary-with-voids comes before arbitrary closed; center line before arbitrary open;
        ' mirrored before derived; and circle hollow before circle. Moving a supertype test
        ' earlier would give its subtypes the wrong label and drop their extra dimensions.
        If TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcRoundedRectangleProfileDef Then

            labelKey = "ROUNDED_RECTANGLE"

            Column = GetLengthProperty(Table, "X_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef).XDim)

            Column = GetLengthProperty(Table, "Y_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef).YDim)

            Column = GetLengthProperty(Table, "ROUNDING_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRoundedRectangleProfileDef).RoundingRadius)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcRectangleHollowProfileDef Then

            ' The shared X_DIM and Y_DIM values are read through the rectangle supertype cast,
            ' which is valid because the hollow profile derives from it.
            labelKey = "RECTANGLE_HOLLOW"

            Column = GetLengthProperty(Table, "X_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef).XDim)

            Column = GetLengthProperty(Table, "Y_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef).YDim)

            ' This key is spelled WALL_THKNESS, and the circle hollow and C-shape branches use the
            ' same spelling, so all three write to one column.
            Column = GetLengthProperty(Table, "WALL_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleHollowProfileDef).WallThickness)

            Column = GetLengthProperty(Table, "INNER_FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleHollowProfileDef).InnerFilletRadius)

            Column = GetLengthProperty(Table, "OUTER_FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleHollowProfileDef).OuterFilletRadius)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef Then

            ' Plain rectangles reach this branch only after the two rectangle subtypes above have
            ' failed to match.
            labelKey = "RECTANGLE"

            Column = GetLengthProperty(Table, "X_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef).XDim)

            Column = GetLengthProperty(Table, "Y_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef).YDim)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcArbitraryProfileDefWithVoids Then

            ' The arbitrary profile types record only PROFILE_TYPE; no dimension columns are
            ' written for them.
            labelKey = "ARBITRARY_WITH_VOIDS"

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcArbitraryClosedProfileDef Then

            labelKey = "ARBITRARY_CLOSED"

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcCenterLineProfileDef Then

            ' A center-line profile is an arbitrary open profile with a thickness, so this test
            ' must precede the arbitrary-open test below.
            labelKey = "CENTER_LINE"

            Column = GetLengthProperty(Table, "THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCenterLineProfileDef).Thickness)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcArbitraryOpenProfileDef Then

            labelKey = "ARBITRARY_OPEN"

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcCompositeProfileDef Then

            ' Composite, mirrored and derived profiles have no dimension columns; instead, their
            ' Label goes into a PROFILE_LABEL string column.
            labelKey = "COMPOSITE"

            sColumn = GetCommentsProperty(Table, "PROFILE_LABEL", p_modelView)
            RemoveOrSetCellValue(p_row, sColumn, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCompositeProfileDef).Label)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcMirroredProfileDef Then

            ' The mirrored Label is read through the derived-profile cast, which works because
            ' mirrored derives from derived in IFC4.
            labelKey = "MIRRORED"

            sColumn = GetCommentsProperty(Table, "PROFILE_LABEL", p_modelView)
            RemoveOrSetCellValue(p_row, sColumn, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcDerivedProfileDef).Label)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcDerivedProfileDef Then

            labelKey = "DERIVED"

            sColumn = GetCommentsProperty(Table, "PROFILE_LABEL", p_modelView)
            RemoveOrSetCellValue(p_row, sColumn, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcDerivedProfileDef).Label)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef Then

            labelKey = "ASYMMETRIC_I_SHAPE"

            Column = GetLengthProperty(Table, "BT_FLG_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).BottomFlangeWidth)

            Column = GetLengthProperty(Table, "OVERALL_DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).OverallDepth)

            Column = GetLengthProperty(Table, "WEB_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).WebThickness)

            Column = GetLengthProperty(Table, "BT_FLG_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).BottomFlangeThickness)

            Column = GetLengthProperty(Table, "BT_FLG_FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).BottomFlangeFilletRadius)

            Column = GetLengthProperty(Table, "TOP_FLG_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).TopFlangeWidth)

            Column = GetLengthProperty(Table, "TOP_FLG_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).TopFlangeThickness)

            Column = GetLengthProperty(Table, "TOP_FLG_FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).TopFlangeFilletRadius)

            Column = GetLengthProperty(Table, "BT_FLG_EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).BottomFlangeEdgeRadius)

            ' Slopes use GetAngleProperty, while every other asymmetric I-shape value here is a
            ' length.
            Column = GetAngleProperty(Table, "BT_FLG_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).BottomFlangeSlope)

            Column = GetLengthProperty(Table, "TOP_FLG_EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).TopFlangeEdgeRadius)

            Column = GetAngleProperty(Table, "TOP_FLG_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcAsymmetricIShapeProfileDef).TopFlangeSlope)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcCircleHollowProfileDef Then

            ' The hollow circle's Radius is read through the circle supertype, so it shares the
            ' RADIUS column with plain circles.
            labelKey = "CIRCLE_HOLLOW"

            Column = GetLengthProperty(Table, "RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCircleProfileDef).Radius)

            Column = GetLengthProperty(Table, "WALL_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCircleHollowProfileDef).WallThickness)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcCircleProfileDef Then

            labelKey = "CIRCLE"

            Column = GetLengthProperty(Table, "RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCircleProfileDef).Radius)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcCShapeProfileDef Then

            labelKey = "C_SHAPE"

            Column = GetLengthProperty(Table, "DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCShapeProfileDef).Depth)

            Column = GetLengthProperty(Table, "WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCShapeProfileDef).Width)

            Column = GetLengthProperty(Table, "WALL_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCShapeProfileDef).WallThickness)

            Column = GetLengthProperty(Table, "GIRTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCShapeProfileDef).Girth)

            Column = GetLengthProperty(Table, "INTERNAL_FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcCShapeProfileDef).InternalFilletRadius)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcEllipseProfileDef Then

            labelKey = "ELLIPSE"

            Column = GetLengthProperty(Table, "RADIUS_1", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcEllipseProfileDef).SemiAxis1)

            Column = GetLengthProperty(Table, "RADIUS_2", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcEllipseProfileDef).SemiAxis2)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef Then

            labelKey = "I_SHAPE"

            Column = GetLengthProperty(Table, "OVERALL_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).OverallWidth)

            Column = GetLengthProperty(Table, "OVERALL_DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).OverallDepth)

            Column = GetLengthProperty(Table, "WEB_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).WebThickness)

            Column = GetLengthProperty(Table, "FLG_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).FlangeThickness)

            Column = GetLengthProperty(Table, "FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).FilletRadius)

            Column = GetLengthProperty(Table, "FLG_EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).FlangeEdgeRadius)

            Column = GetAngleProperty(Table, "FLG_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcIShapeProfileDef).FlangeSlope)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef Then

            labelKey = "L_SHAPE"

            Column = GetLengthProperty(Table, "DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef).Depth)

            Column = GetLengthProperty(Table, "WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef).Width)

            Column = GetLengthProperty(Table, "THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef).Thickness)

            Column = GetLengthProperty(Table, "FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef).FilletRadius)

            Column = GetLengthProperty(Table, "EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef).EdgeRadius)

            Column = GetAngleProperty(Table, "LEG_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcLShapeProfileDef).LegSlope)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcTrapeziumProfileDef Then

            labelKey = "TRAPEZIUM"

            Column = GetLengthProperty(Table, "BT_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTrapeziumProfileDef).BottomXDim)

            Column = GetLengthProperty(Table, "TOP_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTrapeziumProfileDef).TopXDim)

            Column = GetLengthProperty(Table, "Y_DIM", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTrapeziumProfileDef).YDim)

            Column = GetLengthProperty(Table, "TOP_X_OFFSET", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTrapeziumProfileDef).TopXOffset)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef Then

            labelKey = "T_SHAPE"

            Column = GetLengthProperty(Table, "DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).Depth)

            Column = GetLengthProperty(Table, "FLG_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).FlangeWidth)

            Column = GetLengthProperty(Table, "WEB_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).WebThickness)

            Column = GetLengthProperty(Table, "FLG_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).FlangeThickness)

            Column = GetLengthProperty(Table, "FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).FilletRadius)

            Column = GetLengthProperty(Table, "FLG_EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).FlangeEdgeRadius)

            Column = GetLengthProperty(Table, "WEB_EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).WebEdgeRadius)

            Column = GetAngleProperty(Table, "WEB_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).WebSlope)

            Column = GetAngleProperty(Table, "FLG_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcTShapeProfileDef).FlangeSlope)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef Then

            labelKey = "U_SHAPE"

            Column = GetLengthProperty(Table, "DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).Depth)

            Column = GetLengthProperty(Table, "FLG_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).FlangeWidth)

            Column = GetLengthProperty(Table, "WEB_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).WebThickness)

            Column = GetLengthProperty(Table, "FLG_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).FlangeThickness)

            Column = GetLengthProperty(Table, "FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).FilletRadius)

            Column = GetLengthProperty(Table, "EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).EdgeRadius)

            Column = GetAngleProperty(Table, "FLG_SLOPE", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcUShapeProfileDef).FlangeSlope)

        ElseIf TypeOf p_profile Is Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef Then

            labelKey = "Z_SHAPE"

            Column = GetLengthProperty(Table, "DEPTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef).Depth)

            Column = GetLengthProperty(Table, "FLG_WIDTH", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef).FlangeWidth)

            Column = GetLengthProperty(Table, "WEB_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef).WebThickness)

            Column = GetLengthProperty(Table, "FLG_THKNESS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef).FlangeThickness)

            Column = GetLengthProperty(Table, "FILLET_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef).FilletRadius)

            Column = GetLengthProperty(Table, "EDGE_RADIUS", p_modelView)
            RemoveOrSetCellValue(p_row, Column, DirectCast(p_profile, Libraries.IFC4.Models.Ifc4.IfcZShapeProfileDef).EdgeRadius)

        Else

            ' Unlisted profile types leave labelKey empty, and the check below turns this into a
            ' False result.
            labelKey = Nothing

        End If

        ' Returning here skips PROFILE_TYPE, so a value left by an earlier run stays in place for
        ' an unlisted profile type.
        If String.IsNullOrWhiteSpace(labelKey) Then Return False

        ' The labelColumn variable is reused: from this line it refers to the PROFILE_TYPE column
        ' instead of PROFILE_NAME.
        labelColumn = GetCommentsProperty(Table, "PROFILE_TYPE", p_modelView)
        RemoveOrSetCellValue(p_row, labelColumn, labelKey)

        Return True

    End Function

    ''' <summary>
    ''' Finds the profile under a clipping result by following FirstOperand through nested clipping
    ''' results until it reaches an extruded area solid. For example, Clip(Clip(ExtrudedAreaSolid,
    ''' half-space), half-space) takes two steps and returns that solid's SweptArea. p_profileDef is
    ''' assigned only on the True path.
    ''' </summary>
    Private Function GetProfileDefOfIfcBooleanClippingResult(p_clippingResult As Libraries.IFC4.Models.Ifc4.IfcBooleanClippingResult, ByRef p_profileDef As Libraries.IFC4.Models.Ifc4.IfcProfileDef) As Boolean

        Dim firstOperand = p_clippingResult.FirstOperand

        ' A Nothing operand ends the loop and returns False. Second operands are never looked at.
        Do While firstOperand IsNot Nothing

            If TypeOf firstOperand Is Libraries.IFC4.Models.Ifc4.IfcBooleanClippingResult Then

                firstOperand = DirectCast(firstOperand, Libraries.IFC4.Models.Ifc4.IfcBooleanClippingResult).FirstOperand

            ElseIf TypeOf firstOperand Is Libraries.IFC4.Models.Ifc4.IfcExtrudedAreaSolid Then

                ' The cast to IfcSweptAreaSolid is valid because an extruded area solid is a swept
                ' area solid. SweptArea may still be Nothing, and AddProfileInformationToRow
                ' rejects that case.
                p_profileDef = DirectCast(firstOperand, Libraries.IFC4.Models.Ifc4.IfcSweptAreaSolid).SweptArea

                Return True
            Else
                ' Any other first-operand type, such as a brep, stops the search at once with
                ' False.
                Return False
            End If

        Loop

        ' Reached only when the operand chain ends in Nothing.
        Return False

    End Function

    ''' <summary>
    ''' Returns True with the first non-mapped item found across all representations, in order.
    ''' p_bHasArea is True while only mapped items have been seen, and is reset to False when a
    ''' non-mapped item is returned. If the product has no representation, both ByRef arguments are
    ''' left untouched; if every item is mapped, p_bHasArea stays True and the result is False.
    ''' </summary>
    Private Function GetAreaProfileGeometry(p_product As Libraries.IFC4.Models.Ifc4.IfcProduct, ByRef p_representationItem As Libraries.IFC4.Models.Ifc4.IfcRepresentationItem, ByRef p_bHasArea As Boolean) As Boolean
        Dim bFound As Boolean = False

        If p_product.Representation IsNot Nothing Then
            For Each Representation As Libraries.IFC4.Models.Ifc4.IfcRepresentation In p_product.Representation.Representations
                For Each revrepresentationItem As Libraries.IFC4.Models.Ifc4.IfcRepresentationItem In Representation.Items
                    ' Mapped items are skipped rather than resolved, unlike in Apply.
                    If TypeOf revrepresentationItem Is Libraries.IFC4.Models.Ifc4.IfcMappedItem Then
                        p_bHasArea = True
                    Else
                        p_bHasArea = False
                        p_representationItem = revrepresentationItem
                        bFound = True
                        Return bFound
                    End If
                Next
            Next
        End If

        Return bFound
    End Function

    ''' <summary>
    ''' Runs the whole update on every in-scope row of product tables. Per row it stops at the first
    ''' representation that yields a label. A row whose representations contain no recognised solid
    ''' keeps all its existing cells.
    ''' </summary>
    Public Sub Apply(modelView As DataModelView.ModelView) Implements ITemplateModule2.Apply
        Dim clippingProfileDef As Libraries.IFC4.Models.Ifc4.IfcProfileDef = Nothing

        ' Tables are chosen by this classification key, and each row of those tables is then
        ' treated as an IfcProduct.
        Dim InheritanceHierarchyKey = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("Products")

        ' Events are suspended only if they were not already suspended, and the Finally block
        ' resumes them only in that case. A caller that suspended them first therefore keeps its
        ' suspension.
        Dim bWasSuspended = modelView.Model.IsSuspendedEvents
        If Not bWasSuspended Then modelView.Model.SuspendEvents(True)

        ' This flag is declared outside all the loops, so at the identifier step it holds the
        ' state of the last item examined in that representation, which may have been set by an
        ' earlier item rather than the one that produced the label.
        Dim bIsMappedItem As Boolean

        Try
            ' Only in-scope tables and rows are processed; rows hidden by the view are left
            ' unchanged.
            For Each tableView In modelView.InScopeTables

                Dim Table As DataModel.Table = tableView.ModelTable

                ' Tables without the Products classification are skipped entirely, so non-product
                ' rows are never cast below.
                If Table.Classifications.Contains(InheritanceHierarchyKey) Then
                    For Each rowView In tableView.InScopeRows
                        ' addedLabelProperty is reset for each row; within a row, it turning True
                        ' is what stops the search over representations.
                        Dim addedLabelProperty As Boolean = False
                        ' The wrapper must be an IfcProduct, or the DirectCast throws and the
                        ' Finally block still resumes events.
                        Dim IfcProduct = DirectCast(Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(rowView.ModelRow), Libraries.IFC4.Models.Ifc4.IfcProduct)
                        If IfcProduct.Representation IsNot Nothing Then
                            Dim commentsPropertyColumn As DataModel.Columns.StringColumn = Nothing
                            ' Representations are tried in order. The inner loop leaves at the
                            ' first recognised solid kind, and this loop leaves once a label has
                            ' been written.
                            For Each Representation In IfcProduct.Representation.Representations
                                For Each RepresentationItem In Representation.Items
                                    Dim geometryItem As Libraries.IFC4.Models.Ifc4.IfcRepresentationItem = Nothing

                                    ' A mapped item is resolved to the items of its mapped
                                    ' representation, and its nested placement is not inspected.
                                    If TypeOf RepresentationItem Is Libraries.IFC4.Models.Ifc4.IfcMappedItem Then

                                        bIsMappedItem = True

                                        Dim revMappedItem = DirectCast(RepresentationItem, Libraries.IFC4.Models.Ifc4.IfcMappedItem)

                                        Dim revRepresentationMap = revMappedItem.MappingSource

                                        If revRepresentationMap IsNot Nothing Then

                                            Dim revRepresentation As Libraries.IFC4.Models.Ifc4.IfcRepresentation = revRepresentationMap.MappedRepresentation

                                            If revRepresentation IsNot Nothing Then
                                                ' Each pass overwrites geometryItem, so only the
                                                ' last item of the mapped representation is
                                                ' classified; for a map holding [A, B], only B is
                                                ' tested. An empty or missing map leaves Nothing,
                                                ' and the item is skipped.
                                                For Each mappedRepresentationItem In revRepresentation.Items
                                                    geometryItem = mappedRepresentationItem
                                                Next
                                            End If

                                        End If
                                    Else
                                        bIsMappedItem = False
                                        geometryItem = RepresentationItem
                                    End If

                                    ' Items that could not be resolved are skipped without writing
                                    ' anything.
                                    If geometryItem Is Nothing Then Continue For

                                    ' The four branches test specific IFC4 solid kinds; any other
                                    ' item type falls through and the next item is tried.
                                    If TypeOf geometryItem Is Libraries.IFC4.Models.Ifc4.IfcExtrudedAreaSolid Then

                                        Dim IfcExtrudedAreaSolid = DirectCast(geometryItem, Libraries.IFC4.Models.Ifc4.IfcExtrudedAreaSolid)
                                        commentsPropertyColumn = GetCommentsProperty(Table, "OUTER_PROFILE_NAME", modelView)
                                        RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, "EXTRUDED_AREA_SOLID")
                                        ' The result depends on the profile: a null or unlisted
                                        ' SweptArea returns False, the row stays unlabelled, and a
                                        ' later representation can overwrite OUTER_PROFILE_NAME.
                                        addedLabelProperty = AddProfileInformationToRow(rowView.ModelRow, IfcExtrudedAreaSolid.SweptArea, modelView)
                                        ' This leaves only the item loop; the addedLabelProperty
                                        ' check after it decides whether to leave the
                                        ' representation loop as well.
                                        Exit For

                                    ElseIf TypeOf geometryItem Is Libraries.IFC4.Models.Ifc4.IfcBooleanClippingResult Then

                                        ' clippingProfileDef is shared by all rows and keeps the
                                        ' previous row's profile when no profile is found. It is only
                                        ' read when the call returns True.
                                        If GetProfileDefOfIfcBooleanClippingResult(DirectCast(geometryItem, Libraries.IFC4.Models.Ifc4.IfcBooleanClippingResult), clippingProfileDef) Then
                                            addedLabelProperty = AddProfileInformationToRow(rowView.ModelRow, clippingProfileDef, modelView)
                                        End If

                                        ' OUTER_PROFILE_NAME is written after the profile attempt,
                                        ' because its text depends on whether a profile was
                                        ' recorded.
                                        commentsPropertyColumn = GetCommentsProperty(Table, "OUTER_PROFILE_NAME", modelView)
                                        ' If no profile was found or it was unlisted, the row is
                                        ' labelled "..._WITHOUT_PROFILE" and addedLabelProperty is
                                        ' forced True, so the representation identifier is still
                                        ' recorded and the search stops.
                                        If Not addedLabelProperty Then
                                            RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, "BOOLEAN_CLIPPING_RESULT_WITHOUT_PROFILE")
                                            addedLabelProperty = True
                                        Else
                                            RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, "BOOLEAN_CLIPPING_RESULT")
                                        End If
                                        Exit For

                                    ElseIf TypeOf geometryItem Is Libraries.IFC4.Models.Ifc4.IfcFacetedBrepWithVoids Then

                                        ' The with-voids brep is tested before the plain faceted
                                        ' brep because it is an IFC4 subtype of it. Both record
                                        ' only the label, with no profile columns.
                                        commentsPropertyColumn = GetCommentsProperty(Table, "OUTER_PROFILE_NAME", modelView)
                                        RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, "FACETED_BREP_WITH_VOIDS")
                                        addedLabelProperty = True
                                        Exit For

                                    ElseIf TypeOf geometryItem Is Libraries.IFC4.Models.Ifc4.IfcFacetedBrep Then

                                        commentsPropertyColumn = GetCommentsProperty(Table, "OUTER_PROFILE_NAME", modelView)
                                        RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, "FACETED_BREP")
                                        addedLabelProperty = True
                                        Exit For

                                    End If

                                Next

                                ' The identifier is written only for the representation that
                                ' produced the label, and then the search for this row ends.
                                If addedLabelProperty Then
                                    commentsPropertyColumn = GetCommentsProperty(Table, "REPRESENTATION_IDENTIFIER", modelView)
                                    ' A non-mapped identifier that is Nothing or blank removes the
                                    ' REPRESENTATION_IDENTIFIER cell.
                                    If Not bIsMappedItem Then
                                        RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, Representation.RepresentationIdentifier)
                                    Else
                                        ' Mapped results are marked with a suffix; for example,
                                        ' "Body" becomes "Body (MAPPED)". A Nothing identifier
                                        ' formats as " (MAPPED)", which is not blank and is
                                        ' therefore stored.
                                        RemoveOrSetCellValue(rowView.ModelRow, commentsPropertyColumn, String.Format("{0} (MAPPED)", Representation.RepresentationIdentifier))
                                    End If
                                    ' Stops at the first representation that yielded a label, so
                                    ' later representations cannot overwrite this row's cells.
                                    Exit For
                                End If
                            Next

                        End If
                    Next
                End If
            Next
        Finally
            ' Runs even when a cast or column operation throws, so a suspension started here never
            ' outlives Apply.
            If Not bWasSuspended Then modelView.Model.ResumeEvents()
        End Try


    End Sub

    ''' <summary>
    ''' Always tells the host that the model changed, even when no row was touched.
    ''' </summary>
    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule2.ModelChanged
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The view itself is reported unchanged, even though newly created columns may have been
    ''' included in it.
    ''' </summary>
    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule2.ModelViewChanged
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Geometry is only read, never edited, so reference geometry is reported unchanged.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property
End Class

End Namespace
