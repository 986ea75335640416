' Stand-in of the host application's developer API (data model part): a model with tables,
' columns, rows, cells, row references by name, groups and 3D reference geometry, held in memory
' and built in code.

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Belritro.Simplebim.Developer.Core.DataCube.DataModel

    Public Class Model

        Public Sub New(cube As Cube)
            Me.Cube = cube
            Tables = New TableCollection(Me)
        End Sub

        Public ReadOnly Property Cube As Cube
        Public ReadOnly Property Tables As TableCollection
        Public ReadOnly Property Groups As New GroupCollection
        Public ReadOnly Property ReferenceGeometry3D As New ReferenceGeometry.ReferenceGeometry3D
        Public ReadOnly Property IsSuspendedEvents As Boolean

        Public Sub SuspendEvents(suspend As Boolean)
            _IsSuspendedEvents = suspend
        End Sub

        Public Sub ResumeEvents()
            _IsSuspendedEvents = False
        End Sub

    End Class

    Public Class TableCollection
        Inherits List(Of Table)

        Private ReadOnly _model As Model

        Friend Sub New(model As Model)
            _model = model
        End Sub

        Public Overloads Function Add(identity As IdentityBase) As Table
            Dim table As New Table(_model, identity)
            Add(table)
            Return table
        End Function

        ''' <summary>
        ''' The table with this key, else with this name; Nothing when there is none.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(keyOrName As String) As Table
            Get
                Return If(Find(Function(t) t.Key = keyOrName), Find(Function(t) t.Name = keyOrName))
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(identity As IdentityBase) As Table
            Get
                Return Find(Function(t) t.Identities.Contains(identity))
            End Get
        End Property

    End Class

    Public Class Table

        Friend Sub New(model As Model, identity As IdentityBase)
            Me.Model = model
            Identities.Add(identity)
            Rows = New TableRowCollection(Me)
        End Sub

        Public ReadOnly Property Model As Model
        Public ReadOnly Property Identities As New ItemIdentityCollection
        Public ReadOnly Property Classifications As New ItemClassificationCollection
        Public ReadOnly Property Columns As New ColumnCollection
        Public ReadOnly Property Rows As TableRowCollection

        Public ReadOnly Property Cube As Cube
            Get
                Return Model.Cube
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                Return Identities(0).Key
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Identities(0).Name
            End Get
        End Property

        Public Function TryGetColumn(identity As IdentityBase, ByRef column As ColumnBase) As Boolean
            Return TryAssign(Columns(identity.Key), column)
        End Function

        ''' <summary>
        ''' Finds the column by its key, else by its name.
        ''' </summary>
        Public Function TryGetColumn(keyOrName As String, ByRef column As ColumnBase) As Boolean
            Return TryAssign(If(Columns(keyOrName), Columns.FirstOrDefault(Function(c) c.Name = keyOrName)), column)
        End Function

    End Class

    Public Class ColumnCollection
        Inherits List(Of ColumnBase)

        ''' <summary>
        ''' Raised for each new column, so that the views of the table take it into their scope.
        ''' </summary>
        Friend Event ColumnAdded(column As ColumnBase)

        Default Public Overloads ReadOnly Property Item(key As String) As ColumnBase
            Get
                Return Find(Function(c) c.Key = key)
            End Get
        End Property

        Public Overloads Function Contains(key As String) As Boolean
            Return Item(key) IsNot Nothing
        End Function

        Public Overloads Function Add(identity As IdentityBase, type As ColumnType) As ColumnBase
            Return Add(identity, type, AggregationType.Single)
        End Function

        ''' <summary>
        ''' The column of the identity; it is made when the table has none.
        ''' </summary>
        Public Overloads Function Add(identity As IdentityBase, type As ColumnType, aggregation As AggregationType) As ColumnBase
            Dim column As ColumnBase = Item(identity.Key)
            If column IsNot Nothing Then Return column
            Select Case type
                Case ColumnType.Text, ColumnType.String, ColumnType.StringColumn
                    column = New StringColumn(identity, type, aggregation)
                Case ColumnType.Measure
                    column = New MeasureValueColumn(identity, aggregation, Units.UnitType.Length)
                Case Else
                    column = New ColumnBase(identity, type, aggregation)
            End Select
            Return Added(column)
        End Function

        Public Overloads Function Add(identity As IdentityBase, unit As Units.UnitType, aggregation As AggregationType) As MeasureValueColumn
            Dim column As ColumnBase = Item(identity.Key)
            If column IsNot Nothing Then Return DirectCast(column, MeasureValueColumn)
            Return DirectCast(Added(New MeasureValueColumn(identity, aggregation, unit)), MeasureValueColumn)
        End Function

        Private Function Added(column As ColumnBase) As ColumnBase
            Add(column)
            RaiseEvent ColumnAdded(column)
            Return column
        End Function

    End Class

    Public Class ColumnBase

        Friend Sub New(identity As IdentityBase, type As ColumnType, aggregation As AggregationType)
            Me.Identity = identity
            ColumnType = type
            AggregationType = aggregation
        End Sub

        Public ReadOnly Property Identity As IdentityBase
        Public ReadOnly Property ColumnType As ColumnType
        Public ReadOnly Property AggregationType As AggregationType
        Public ReadOnly Property Classifications As New ItemClassificationCollection

        Public ReadOnly Property Key As String
            Get
                Return Identity.Key
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Identity.Name
            End Get
        End Property

    End Class

    Public Class TableRowCollection
        Inherits List(Of Row)

        Private ReadOnly _table As Table

        Friend Sub New(table As Table)
            _table = table
        End Sub

        Public Overloads Function Add() As Row
            Dim row As New Row(_table, Count + 1)
            Add(row)
            Return row
        End Function

    End Class

    Public Class Row

        Friend Sub New(table As Table, key As Integer)
            Me.Table = table
            Me.Key = key
            Reference = New ReferenceValue(Me)
            Helper = New RowHelper(Me)
        End Sub

        Public ReadOnly Property Table As Table
        Public ReadOnly Property Key As Integer
        Public ReadOnly Property Reference As ReferenceValue
        Public ReadOnly Property Helper As RowHelper
        Public ReadOnly Property Cells As New CellCollection

        Public ReadOnly Property HasReferenceGeometry3D As Boolean
            Get
                Return Table.Model.ReferenceGeometry3D.GetActorsReferencedByRow(Me).Count > 0
            End Get
        End Property

        Public ReadOnly Property HasReferenceGeometry As Boolean
            Get
                Return HasReferenceGeometry3D
            End Get
        End Property

        Public Shared Operator =(left As Row, right As Row) As Boolean
            Return left Is right
        End Operator

        Public Shared Operator <>(left As Row, right As Row) As Boolean
            Return left IsNot right
        End Operator

    End Class

    Public Class Cell

        Friend Sub New(value As Object)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Object

        Public ReadOnly Property HasNonEmptyValue As Boolean
            Get
                Return Value IsNot Nothing AndAlso Not (TypeOf Value Is String AndAlso CStr(Value).Length = 0)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The values of one row by column key.
    ''' </summary>
    Public Class CellCollection

        Private ReadOnly _values As New Dictionary(Of String, Object)

        ''' <summary>
        ''' An empty cell when the row has no value in the column.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As Cell
            Get
                Dim value As Object = Nothing
                _values.TryGetValue(key, value)
                Return New Cell(value)
            End Get
        End Property

        Public Sub Add(key As String, value As Object)
            _values(key) = value
        End Sub

        Public Sub Remove(key As String)
            _values.Remove(key)
        End Sub

    End Class

    ''' <summary>
    ''' Reads typed cell values of one row; a column may be given by itself or by its key or name.
    ''' </summary>
    Public Class RowHelper

        Private ReadOnly _row As Row

        Friend Sub New(row As Row)
            _row = row
        End Sub

        Private Function TryGetValue(Of T)(column As ColumnBase, ByRef value As T) As Boolean
            Dim stored = _row.Cells(column.Key).Value
            If Not TypeOf stored Is T Then Return False
            value = DirectCast(stored, T)
            Return True
        End Function

        Private Function TryGetValue(Of T)(columnName As String, ByRef value As T) As Boolean
            Dim column As ColumnBase = Nothing
            Return _row.Table.TryGetColumn(columnName, column) AndAlso TryGetValue(column, value)
        End Function

        Public Function TryGetString(column As ColumnBase, ByRef value As String) As Boolean
            Return TryGetValue(column, value)
        End Function

        Public Function TryGetString(columnName As String, ByRef value As String) As Boolean
            Return TryGetValue(columnName, value)
        End Function

        Public Function TryGetStringValueList(column As ColumnBase, ByRef value As StringValueList) As Boolean
            Return TryGetValue(column, value)
        End Function

        Public Function TryGetMeasureValue(column As ColumnBase, ByRef value As MeasureValue) As Boolean
            Return TryGetValue(column, value)
        End Function

        Public Function TryGetDoubleValue(column As ColumnBase, ByRef value As DoubleValue) As Boolean
            Return TryGetValue(column, value)
        End Function

        Public Function TryGetIntegerValue(column As ColumnBase, ByRef value As IntegerValue) As Boolean
            Return TryGetValue(column, value)
        End Function

        Public Function TryGetReferenceValueList(column As ColumnBase, ByRef value As ReferenceValueList) As Boolean
            Return TryGetValue(column, value)
        End Function

        ''' <summary>
        ''' The row that the named reference column points at.
        ''' </summary>
        Public Function TryGetReferencedRow(columnName As String, ByRef row As Row) As Boolean
            Dim reference As ReferenceValue = Nothing
            If Not TryGetValue(columnName, reference) Then Return False
            row = reference.Row
            Return True
        End Function

        ''' <summary>
        ''' The rows that the named reference list column points at.
        ''' </summary>
        Public Function TryGetReferencedRows(columnName As String, ByRef rows As Query.RowCollection) As Boolean
            Dim references As ReferenceValueList = Nothing
            If Not TryGetValue(columnName, references) Then Return False
            rows = New Query.RowCollection
            rows.AddRange(references.Select(Function(r) r.Row))
            Return True
        End Function

    End Class

    Public Enum RowGroupType
        Manual
    End Enum

    Public Class GroupCollection
        Inherits List(Of RowGroupBase)

        Public Overloads Function Add(name As String, type As RowGroupType, classification As ClassificationBase) As RowGroupBase
            Dim group As New ManualRowGroup(Me, name, classification)
            Add(group)
            Return group
        End Function

        ''' <summary>
        ''' The groups of the classification, and with includeChildren those of the classifications
        ''' below it too.
        ''' </summary>
        Public Function GetGroupsByClassification(classification As ClassificationBase, includeChildren As Boolean) As List(Of RowGroupBase)
            Return FindAll(Function(g) g.Classification Is classification OrElse (includeChildren AndAlso classification.Includes(g.Classification)))
        End Function

    End Class

    Public MustInherit Class RowGroupBase
        Implements IDisposable

        Private ReadOnly _groups As GroupCollection

        Protected Sub New(groups As GroupCollection, name As String, classification As ClassificationBase)
            _groups = groups
            Me.Name = name
            Me.Classification = classification
        End Sub

        Public Property Name As String
        Public ReadOnly Property Classification As ClassificationBase
        Public ReadOnly Property Rows As New List(Of Row)

        Public Sub Dispose() Implements IDisposable.Dispose
            _groups.Remove(Me)
        End Sub

    End Class

    Public Class ManualRowGroup
        Inherits RowGroupBase

        Friend Sub New(groups As GroupCollection, name As String, classification As ClassificationBase)
            MyBase.New(groups, name, classification)
        End Sub

        Public Sub AddRows(rows As IEnumerable(Of Row))
            Me.Rows.AddRange(rows.Except(Me.Rows))
        End Sub

    End Class

End Namespace

Namespace Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

    Public Enum ColumnType
        Text
        [String]
        StringColumn
        TTSKey
        Numeric
        Measure
        IntegerValue
        DoubleValue
        Reference
    End Enum

    Public Class StringColumn
        Inherits ColumnBase

        Friend Sub New(identity As IdentityBase, type As ColumnType, aggregation As AggregationType)
            MyBase.New(identity, type, aggregation)
        End Sub

    End Class

    Public Class MeasureValueColumn
        Inherits ColumnBase

        Friend Sub New(identity As IdentityBase, aggregation As AggregationType, unit As Units.UnitType)
            MyBase.New(identity, ColumnType.Measure, aggregation)
            UnitType = unit
        End Sub

        Public ReadOnly Property UnitType As Units.UnitType

    End Class

End Namespace

Namespace Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

    Public Class MeasureValue

        Public Sub New(value As Double)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Double

        Public Overrides Function ToString() As String
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class DoubleValue

        Public Sub New(value As Double)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Double

    End Class

    Public Class IntegerValue

        Public Sub New(value As Integer)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Integer

    End Class

    Public Class StringValueList

        Public ReadOnly Property Items As New List(Of String)

        Public Sub AddItem(value As String)
            Items.Add(value)
        End Sub

    End Class

    ''' <summary>
    ''' A reference to a row; each row has one.
    ''' </summary>
    Public Class ReferenceValue

        Friend Sub New(row As Row)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row As Row

    End Class

    Public Enum ReferenceListType
        Unordered
    End Enum

    Public Class ReferenceValueList
        Inherits List(Of ReferenceValue)

        Public Sub New(Optional capacity As Integer = 0, Optional listType As ReferenceListType = ReferenceListType.Unordered)
            MyBase.New(capacity)
            Me.ListType = listType
        End Sub

        Public ReadOnly Property ListType As ReferenceListType

    End Class

End Namespace
