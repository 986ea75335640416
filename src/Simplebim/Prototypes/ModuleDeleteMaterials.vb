Option Compare Text

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj
Imports Resources2
Imports Classifications

Namespace Simplebim.Prototypes
''' <summary>
''' Clears every row of a fixed list of tables and totals the rows removed.
''' </summary>
Public Class toolDeleteMaterials : Implements Layers.ITemplateModule2, IWithModuleConfiguration

    Private _configuration As ModuleConfiguration
    Private _rowsDeleted As Integer 'Wordt bij elke Apply weer op 0 gezet.

    Public ReadOnly Property Guid As Guid Implements Layers.ITemplateModule2.Guid
        Get
            Return New Guid("{BCAE7BA7-2570-4843-ACBA-66C9B555ADC2}")
        End Get
    End Property
    Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
        Get
            Return "Delete empty materials and groups"
        End Get
    End Property
    Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
        Get
            Return "Module to delete empty materials and groups"
        End Get
    End Property
    Public ReadOnly Property Image As Drawing.Bitmap Implements Layers.ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements Layers.ITemplateModule2.Enabled
        Get
            Dim check As Boolean = True
            ' Both checks must pass. If the date check fails, the version check is not run.
            If Not LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, check) Then Return False
            If Not LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, check) Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
        Get
            Return False
        End Get
    End Property
    Public Sub Apply(modelView As DataCube.DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply

        _rowsDeleted = 0
        ' Each table is cleared on its own and the counts are summed. For example, 3, 0 and 5 rows
        ' give _rowsDeleted = 8.
        _rowsDeleted += Remove(StringTable.GetString(14818), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(14854), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(14942), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15000), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15064), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15120), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15204), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15250), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15302), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15364), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15432), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15476), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15526), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15582), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15648), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15730), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15802), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15858), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15918), modelView.Model)
        _rowsDeleted += Remove(StringTable.GetString(15984), modelView.Model)

    End Sub
    Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
        Get
            ' True only when the last Apply cleared at least one row.
            Return _rowsDeleted > 0
        End Get
    End Property
    Public ReadOnly Property ModelViewChanged As Boolean Implements Layers.ITemplateModule2.ModelViewChanged
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements Layers.ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            If _configuration Is Nothing Then _configuration = New ModuleConfiguration()
            Return _configuration
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of rows cleared. A table that does not exist or is already empty counts
    ''' as 0 and produces no message.
    ''' </summary>
    Private Function Remove(TableName As String, model As DataCube.DataModel.Model) As Integer
        Dim rowsInTable As Integer = 0
        Dim table As DataCube.DataModel.Table = model.Tables(TableName)
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
            ' The count is taken before Clear, which empties the collection.
            rowsInTable = table.Rows.Count
            table.Rows.Clear()
        End If
        ' table.Name is only read when rowsInTable > 0, which can only happen when table was
        ' found.
        If rowsInTable > 0 Then Belritro.Simplebim.Developer.Core.Application.ReportInformation(String.Format("{0} {1} will be deleted.", rowsInTable, table.Name))
        Return rowsInTable
    End Function
End Class

''' <summary>
''' Collects in-scope groups of one classification whose name matches a pattern, creates a new
''' manual group, moves their rows into it and disposes the sources.
''' </summary>
Public Class toolGroupMerge : Implements Layers.ITemplateModule2, IWithModuleConfiguration

    Private _configuration As ModuleConfiguration

    Public ReadOnly Property Guid As Guid Implements Layers.ITemplateModule2.Guid
        Get
            Return New Guid("{6BA58652-78CB-4403-89A2-51F2AD571E51}")
        End Get
    End Property
    Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
        Get
            Return "Merge groups"
        End Get
    End Property
    Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
        Get
            Return "Merge groups with same classification and same name, and create new group with given name and classification."
        End Get
    End Property
    Public ReadOnly Property Image As Drawing.Bitmap Implements Layers.ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements Layers.ITemplateModule2.Enabled
        Get
            Dim check As Boolean = True
            If Not LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, check) Then Return False
            If Not LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, check) Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
        Get
            Return False
        End Get
    End Property
    Public Sub Apply(modelView As DataCube.DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply

        Dim viewGroup As DataCube.DataModelView.RowViewGroup = Nothing

        Dim criteriumClassificationName As String = String.Empty
        Dim groupName As String = String.Empty
        Dim criteriumName As String = String.Empty
        Dim criteriumGroupClassificationObject As DataCube.Identification.ClassificationBase = Nothing
        Dim criteriumGroupClassification As DataCube.Identification.ClassificationBase = Nothing
        Dim isMixedClassification As Boolean = False

        '------- STAP 1
        ' Haal parameters op
        Configuration.TryGetValue(StringTable.GetString(3060), criteriumClassificationName)
        Configuration.TryGetValue(StringTable.GetString(17098), groupName)
        Configuration.TryGetValue(StringTable.GetString(3086), criteriumName)
        ' A blank classification name is replaced by a default, unlike the two values below.
        If String.IsNullOrWhiteSpace(criteriumClassificationName) Then criteriumClassificationName = StringTable.GetString(3076)
        ' An empty group name or name pattern ends Apply before anything is created.
        If String.IsNullOrWhiteSpace(groupName) Then Exit Sub
        If String.IsNullOrWhiteSpace(criteriumName) Then Exit Sub

        '------- STAP 2
        criteriumGroupClassificationObject = ClassificationResolver.ResolveClassification(criteriumClassificationName, modelView.Cube)
        If criteriumGroupClassificationObject Is Nothing Then Exit Sub ' Als classification niet bestaat, dan ook geen groepen genereren.

        '------- STAP 3
        'ophalen welke groepen samengevoegd worden
        Dim rowViewGroups As New List(Of DataCube.DataModelView.RowViewGroup)
        For Each group As DataCube.DataModel.RowGroupBase In modelView.Model.Groups.GetGroupsByClassification(criteriumGroupClassificationObject, True)
            ' Groups outside the view's scope are skipped. TryGetGroup also fills viewGroup with the
            ' view group used below.
            If modelView.InScopeGroups.TryGetGroup(group, viewGroup) = False Then Continue For
            ' With Option Compare Text this Like test is case-insensitive, and criteriumName is a
            ' pattern: * matches any run of characters, ? a single one, # a digit.
            If Not viewGroup.Name Like criteriumName Then Continue For
            ' The first matching group fixes the classification. Every later match must be that
            ' same classification object, compared by reference, or the loop stops and marks the
            ' set as mixed.
            If criteriumGroupClassification IsNot Nothing Then
                If criteriumGroupClassification Is group.Classification Then
                    rowViewGroups.Add(viewGroup)
                Else
                    isMixedClassification = True
                    Exit For
                End If
            Else
                rowViewGroups.Add(viewGroup)
                criteriumGroupClassification = group.Classification
            End If
        Next

        '------- STAP 4
        If criteriumGroupClassification Is Nothing Then criteriumGroupClassification = modelView.Cube.Classifications.Item(StringTable.GetString(17110))
        ' Add is asked for a Manual group. CType throws InvalidCastException if the returned
        ' object is not a ManualRowGroup.
        Dim newGroup As DataCube.DataModel.ManualRowGroup = CType(modelView.Model.Groups.Add(groupName, DataCube.DataModel.RowGroupType.Manual, criteriumGroupClassification), DataCube.DataModel.ManualRowGroup)
        Dim newViewGroup As DataCube.DataModelView.RowViewGroup = modelView.InScopeGroups.Add(newGroup)
        modelView.FilteredInGroups.Add(newViewGroup)

        ' Rows are only moved, and source groups only disposed, when every matched group shares
        ' one classification. The new group has already been created above at this point.
        If isMixedClassification Then Exit Sub

        ' Step 5
        ' Insert source rows into target group
        For Each rowViewGroup As DataCube.DataModelView.RowViewGroup In rowViewGroups
            ' All rows are copied into the new group in this pass before any source group is
            ' disposed in the next, so every read happens while all sources still exist.
            newGroup.AddRows(rowViewGroup.LocalInScopeRows.GetModelRows)
        Next

        ' Step 6
        ' Dispose all source groups
        For Each srcGroup As DataCube.DataModelView.RowViewGroup In rowViewGroups
            srcGroup.ModelGroup.Dispose()
        Next
    End Sub
    Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
        Get
            ' Always reported as True, also when Apply ended early without touching the model.
            Return True
        End Get
    End Property
    Public ReadOnly Property ModelViewChanged As Boolean Implements Layers.ITemplateModule2.ModelViewChanged
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements Layers.ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            If _configuration Is Nothing Then
                _configuration = New ModuleConfiguration()
                ' The configuration is created on first access and seeded with one key. Later
                ' calls return that same instance.
                _configuration.Add(StringTable.GetString(11170))
            End If
            Return _configuration
        End Get
    End Property
End Class
End Namespace
