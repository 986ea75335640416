Option Compare Text

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Prototypes
Public Class toolCombiner
    Implements Belritro.Simplebim.Developer.Core.DataCube.Layers.ITemplateModule2
    Implements Belritro.Simplebim.Developer.Core.IWithModuleConfiguration

#Region "Module Interface"

    Private _configuration As Belritro.Simplebim.Developer.Core.ModuleConfiguration

    Private Shared _instance As toolCombiner

    Public ReadOnly Property Guid() As System.Guid Implements Layers.ITemplateModule2.Guid
        Get
                ' A constant identity, so every run reports the same module Guid.
                Return New System.Guid("{CE157673-6A28-46FC-BFA8-504EBD3F4CE4}")
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements Layers.ITemplateModule2.Name
        Get
            Return ("Tools Combiner")
        End Get
    End Property

    Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements Layers.ITemplateModule2.Description
        Get
            Return ("Combine Revit data and IFC quantities to LOD materials")
        End Get
    End Property

    Public ReadOnly Property Image() As System.Drawing.Bitmap Implements Layers.ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean Implements Layers.ITemplateModule2.Enabled
        Get

            Dim strict As Boolean = True

            ' The release date is checked before version compatibility, so an expired date
            ' disables the module whatever the version, and both checks use the strict mode.
            If Not Licensing.LicenseChecker.IsLicenseDateValid(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetReleaseDate(), Me.Name, strict) Then Return False

            If Licensing.LicenseChecker.CheckVersionCompatibility(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetVersion(), Me.Name, strict) Then Return True

            Return False

        End Get
    End Property

    Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The value of UDW_CONFIGURATION names a table, a target column and one or more source columns,
    ''' separated by ";". For each in-scope row of the table, the source values in order, joined by a
    ''' space, go into the target. A row where a source has no value is left as it is.
    ''' </summary>
    Public Sub Apply(ByVal modelView As ModelView) Implements Layers.ITemplateModule2.Apply

        Dim setting As String = Nothing
        Dim table As TableView = Nothing
        Dim columns As New List(Of ColumnView)

        'An empty value does nothing
        If Not Configuration.TryGetValue("UDW_CONFIGURATION", setting) OrElse String.IsNullOrWhiteSpace(setting) Then Return

        Dim titles() As String = setting.Split(";"c)

        If titles.Length < 3 Then
            Application.ReportError(String.Format("{0}: UDW_CONFIGURATION needs a table, a target column and a source column.", Me.Name))
            Return
        End If

        If Not TryGetTableView(titles(0), modelView, table) Then
            Application.ReportError(String.Format("{0}: table '{1}' is not found.", Me.Name, titles(0)))
            Return
        End If

        'The target column first, then the source columns
        For Each title As String In titles.Skip(1)

            Dim column As ColumnView = Nothing

            If Not TryGetColumnView(title, table, column) Then
                Application.ReportError(String.Format("{0}: column '{1}' is not found in table '{2}'.", Me.Name, title, table.Name))
                Return
            End If

            columns.Add(column)

        Next

        For Each row As RowView In table.InScopeRows

            Dim values As New List(Of String)

            For Each source As ColumnView In columns.Skip(1)

                Dim cell As DataModel.Cell = row.Cells(source.Key)
                Dim value As String = If(cell.HasNonEmptyValue, cell.Value.ToString(), Nothing)

                If Not IsSatisfied(True, value) Then Exit For

                values.Add(value)

            Next

            If values.Count = columns.Count - 1 Then
                row.ModelRow.Cells.Add(columns(0).Key, String.Join(" ", values))
            End If

        Next

    End Sub

    ''' <summary>
    ''' True when the condition is off, or when it is on and a value is present; false only for an
    ''' on condition with no value.
    ''' </summary>
    Private Function IsSatisfied(ByVal condition As Boolean, ByVal value As String) As Boolean

        If condition Then
            If value IsNot Nothing Then
                Return True
            End If
        Else
            If Not condition Then Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Tries the title as an identity key or a column name first. If that fails, it maps the title
    ''' to an IFC4 key and matches that key by identity only, never by name.
    ''' </summary>
    Private Function TryGetColumnView(ByVal title As String, ByVal table As TableView, ByRef column As ColumnView) As Boolean

        If FindColumnView(title, table, True, column) Then
            Return True
        End If


        Dim ifc4Key As String = String.Empty

        If Libraries.IFC4.Identities.TryGetIFC4Key(title, ifc4Key) Then
            If FindColumnView(ifc4Key, table, False, column) Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' The identity key is tried first. Name matching runs only when searchByName is set: first on
    ''' the column names, then on the names of each column's identities. A Nothing title throws on
    ''' Trim.
    ''' </summary>
    Private Function FindColumnView(ByVal title As String, ByVal table As TableView, ByVal searchByName As Boolean, ByRef column As ColumnView) As Boolean

        Dim identity As IdentityBase = Nothing

        Dim modelColumn As DataModel.ColumnBase

        Dim candidate As ColumnView

        'Find the model column by the identity key
        title = title.Trim

        If table.ModelView.Cube.Identities.TryGetValue(title, identity) Then

            modelColumn = table.ModelTable.Columns(identity.Key)

            If modelColumn IsNot Nothing Then

                'Set the column view
                candidate = table.InScopeColumns(modelColumn.Key)

                If candidate IsNot Nothing Then
                    column = candidate
                    Return True
                End If

            End If

        End If

        ' Key-only callers stop here, so a name that merely resembles a key cannot match.
        If Not searchByName Then Return False

        'Use Title only as secondary

        'Find the column view by the Name
        title = title.ToUpper

        For Each candidate In table.InScopeColumns

            If candidate.Name.ToUpper.Trim = title Then
                'Set the column view
                column = candidate
                Return True
            End If

        Next

        'Find the column view by the names of its identities
        For Each candidate In table.InScopeColumns

            For Each identity In candidate.Identities

                If identity.Name.ToUpper.Trim = title Then
                    column = candidate
                    Return True
                End If

            Next

        Next

        Return False

    End Function

    ''' <summary>
    ''' Same search order as FindColumnView, except the name fallback always runs. A Nothing title
    ''' throws on Trim.
    ''' </summary>
    Private Function TryGetTableView(ByVal title As String, ByVal view As ModelView, ByRef table As TableView) As Boolean

        Dim identity As IdentityBase = Nothing

        Dim modelTable As DataModel.Table

        Dim candidate As TableView

        title = title.Trim

        'Find the requested model table by the identity key
        If view.Cube.Identities.TryGetValue(title, identity) Then

            modelTable = view.Model.Tables(identity)

            If modelTable IsNot Nothing Then

                'Find the table view by the model table
                candidate = view.InScopeTables(modelTable.Key)

                If candidate IsNot Nothing Then
                    table = candidate
                    Return True
                End If

            End If

        End If

        'The Key was not found > Search the requested object in the model view by the Name
        title = title.ToUpper

        For Each candidate In view.InScopeTables
            If candidate.Name.ToUpper.Trim = title Then
                table = candidate
                Return True
            End If
        Next

        'Search by the names of the identities of the table views
        For Each candidate In view.InScopeTables

            For Each identity In candidate.Identities

                If identity.Name.ToUpper.Trim = title Then
                    table = candidate
                    Return True
                End If

            Next

        Next

        Return False

    End Function

    ''' <summary>
    ''' Specify if the Model is changed.
    ''' </summary>
    Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
        Get
            ' Reported as true unconditionally, whatever a run actually did.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Specify if the ModelView is changed
    ''' </summary>
    Public ReadOnly Property ModelViewChanged As Boolean Implements Layers.ITemplateModule2.ModelViewChanged
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Specify if the ReferenceGeometry is changed
    ''' </summary>
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements Layers.ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' Created once on first access. Later calls return the same instance with its single
            ' entry.
            If _configuration Is Nothing Then
                _configuration = New ModuleConfiguration
                _configuration.Add("UDW_CONFIGURATION")
            End If
            Return _configuration
        End Get
    End Property


#End Region

End Class

End Namespace
