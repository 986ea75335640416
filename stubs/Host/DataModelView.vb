' Stand-in of the host application's developer API (model view part): views of tables, rows,
' columns and groups over a model, with scope and filter. A new view takes everything of the model
' into its scope and filter; a caller narrows them by removing views from the collections.

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Editor.Core.Common

Namespace Belritro.Simplebim.Developer.Core.DataCube.DataModelView

    Public Class ModelView

        Public Sub New(model As Model)
            Me.Model = model
            For Each table In model.Tables
                Dim view As New TableView(Me, table)
                InScopeTables.Add(view)
                FilteredInTables.Add(view)
            Next
            For Each group In model.Groups
                InScopeGroups.Add(group).LocalInScopeRows.AddRange(InScopeRows.FindAll(Function(r) group.Rows.Contains(r.ModelRow)))
            Next
            FilteredInGroups.AddRange(InScopeGroups)
        End Sub

        Public ReadOnly Property Model As Model
        Public ReadOnly Property InScopeTables As New TableViewCollection
        Public ReadOnly Property FilteredInTables As New TableViewCollection
        Public ReadOnly Property InScopeGroups As New RowViewGroupCollection
        Public ReadOnly Property FilteredInGroups As New RowViewGroupCollection

        Public ReadOnly Property Cube As Cube
            Get
                Return Model.Cube
            End Get
        End Property

        ''' <summary>
        ''' The in-scope rows of all in-scope tables.
        ''' </summary>
        Public ReadOnly Property InScopeRows As RowViewCollection
            Get
                Dim rows As New RowViewCollection
                For Each table In InScopeTables
                    rows.AddRange(table.InScopeRows)
                Next
                Return rows
            End Get
        End Property

        Public Function TryGetInScopeRow(reference As ReferenceValue, ByRef rowView As RowView) As Boolean
            Return TryAssign(InScopeRows.Find(Function(r) r.ModelRow.Reference Is reference), rowView)
        End Function

        Public Function TryGetInScopeColumn(key As String, ByRef columnView As ColumnView) As Boolean
            Return TryAssign(InScopeTables.Select(Function(t) t.InScopeColumns(key)).FirstOrDefault(Function(c) c IsNot Nothing), columnView)
        End Function

        Public Function GetActors3DReferencedByRow(rowView As RowView) As Actor3DKeyCollection
            Return Model.ReferenceGeometry3D.GetActorsReferencedByRow(rowView.ModelRow)
        End Function

    End Class

    Public Class TableViewCollection
        Inherits List(Of TableView)

        ''' <summary>
        ''' Nothing when no view has the key.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(key As String) As TableView
            Get
                Return Find(Function(t) t.Key = key)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A view of one table. Columns added to the table later come into its scope.
    ''' </summary>
    Public Class TableView

        Friend Sub New(modelView As ModelView, table As Table)
            Me.ModelView = modelView
            ModelTable = table
            For Each row In table.Rows
                Dim view As New RowView(Me, row)
                InScopeRows.Add(view)
                FilteredInRows.Add(view)
            Next
            For Each column In table.Columns
                OnColumnAdded(column)
            Next
            AddHandler table.Columns.ColumnAdded, AddressOf OnColumnAdded
        End Sub

        Private Sub OnColumnAdded(column As ColumnBase)
            InScopeColumns.Add(New ColumnView(column))
        End Sub

        Public ReadOnly Property ModelView As ModelView
        Public ReadOnly Property ModelTable As Table
        Public ReadOnly Property InScopeRows As New RowViewCollection
        Public ReadOnly Property FilteredInRows As New RowViewCollection
        Public ReadOnly Property InScopeColumns As New ColumnViewCollection

        Public ReadOnly Property Key As String
            Get
                Return ModelTable.Key
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return ModelTable.Name
            End Get
        End Property

        Public ReadOnly Property Identities As ItemIdentityCollection
            Get
                Return ModelTable.Identities
            End Get
        End Property

    End Class

    Public Class RowView

        Friend Sub New(table As TableView, row As Row)
            Me.Table = table
            ModelRow = row
        End Sub

        Public ReadOnly Property Table As TableView
        Public ReadOnly Property ModelRow As Row

        ''' <summary>
        ''' Set by the include/exclude engine.
        ''' </summary>
        Public Property IncludeExcludeState As IncludeExcludeState

        Public ReadOnly Property Key As Integer
            Get
                Return ModelRow.Key
            End Get
        End Property

        Public ReadOnly Property Cells As CellCollection
            Get
                Return ModelRow.Cells
            End Get
        End Property

        Public ReadOnly Property HasReferenceGeometry As Boolean
            Get
                Return ModelRow.HasReferenceGeometry
            End Get
        End Property

        ''' <summary>
        ''' The colour and transparency of a leaf node as this view shows it.
        ''' </summary>
        Public Function GetAppearance3DNodeInfo(key As Geometry3DNodeKey) As Appearance3DInfo
            Return New Appearance3DInfo(key.Node.Color, key.Node.Transparency)
        End Function

    End Class

    Public Class RowViewCollection
        Inherits List(Of RowView)

        ''' <summary>
        ''' Adds the views of other that this collection does not hold yet.
        ''' </summary>
        Public Sub Merge(other As RowViewCollection)
            AddRange(other.Except(Me).ToList())
        End Sub

        Public Function GetModelRows() As List(Of Row)
            Return ConvertAll(Function(r) r.ModelRow)
        End Function

    End Class

    Public Class ColumnView

        Friend Sub New(column As ColumnBase)
            ModelColumn = column
        End Sub

        Public ReadOnly Property ModelColumn As ColumnBase

        ''' <summary>
        ''' Set by the include/exclude engine.
        ''' </summary>
        Public Property IncludeExcludeState As IncludeExcludeState

        Public ReadOnly Property Key As String
            Get
                Return ModelColumn.Key
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return ModelColumn.Name
            End Get
        End Property

        Public ReadOnly Property ColumnType As ColumnType
            Get
                Return ModelColumn.ColumnType
            End Get
        End Property

        Public ReadOnly Property IsNumericColumn As Boolean
            Get
                Return {ColumnType.Numeric, ColumnType.Measure, ColumnType.IntegerValue, ColumnType.DoubleValue}.Contains(ColumnType)
            End Get
        End Property

        Public ReadOnly Property Identities As ItemIdentityCollection
            Get
                Return New ItemIdentityCollection From {ModelColumn.Identity}
            End Get
        End Property

    End Class

    Public Class ColumnViewCollection
        Inherits List(Of ColumnView)

        ''' <summary>
        ''' Nothing when no view has the key.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(key As String) As ColumnView
            Get
                Return Find(Function(c) c.Key = key)
            End Get
        End Property

    End Class

    Public Class RowViewGroup

        Friend Sub New(group As RowGroupBase)
            ModelGroup = group
        End Sub

        Public ReadOnly Property ModelGroup As RowGroupBase
        Public ReadOnly Property LocalInScopeRows As New RowViewCollection

        Public ReadOnly Property Name As String
            Get
                Return ModelGroup.Name
            End Get
        End Property

    End Class

    Public Class RowViewGroupCollection
        Inherits List(Of RowViewGroup)

        Public Overloads Function Add(group As RowGroupBase) As RowViewGroup
            Dim view As New RowViewGroup(group)
            Add(view)
            Return view
        End Function

        Public Function TryGetGroup(group As RowGroupBase, ByRef view As RowViewGroup) As Boolean
            Return TryAssign(Find(Function(g) g.ModelGroup Is group), view)
        End Function

    End Class

End Namespace
