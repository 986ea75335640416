' Stand-in of the host application's developer API (query engine and command engine): queries
' match cell values for real, and commands change cells.

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Belritro.Simplebim.Developer.Core.DataCube.Query

    Public Class RowCollection
        Inherits List(Of Row)

        ''' <summary>
        ''' Adds the rows of other that this collection does not hold yet.
        ''' </summary>
        Public Sub Merge(other As RowCollection)
            AddRange(other.Except(Me).ToList())
        End Sub

    End Class

    Public Enum StringOperator
        Contains
    End Enum

    ''' <summary>
    ''' Matches the rows whose string value for the identity holds the given value.
    ''' </summary>
    Public Class StringValueQueryItem

        Private ReadOnly _identity As IdentityBase
        Private ReadOnly _ignoreCase As Boolean
        Private ReadOnly _value As String

        Public Sub New(identity As IdentityBase, [operator] As StringOperator, ignoreCase As Boolean, value As String)
            _identity = identity
            _ignoreCase = ignoreCase
            _value = value
        End Sub

        Friend Function Matches(row As Row) As Boolean
            Dim column As ColumnBase = Nothing
            Dim text As String = Nothing
            If Not row.Table.TryGetColumn(_identity, column) OrElse Not row.Helper.TryGetString(column, text) Then Return False
            Return text.IndexOf(_value, If(_ignoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)) >= 0
        End Function

    End Class

    Public Class ModelRowQuery

        Public Sub New(model As Model)
            Me.Model = model
        End Sub

        Friend ReadOnly Property Model As Model
        Friend ReadOnly Property Items As New List(Of StringValueQueryItem)

        Public Sub AddQueryItem(item As StringValueQueryItem)
            Items.Add(item)
        End Sub

    End Class

    Public NotInheritable Class Engine

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The rows of the model that match every item of the query.
        ''' </summary>
        Public Shared Function Run(query As ModelRowQuery) As RowCollection
            Dim result As New RowCollection
            For Each table In query.Model.Tables
                result.AddRange(table.Rows.Where(Function(r) query.Items.All(Function(i) i.Matches(r))))
            Next
            Return result
        End Function

    End Class

End Namespace

Namespace Belritro.Simplebim.Developer.Core.DataCube.Commands

    Public MustInherit Class ModelCommand

        Friend MustOverride Sub Execute()

    End Class

    Public Class SetCellValues
        Inherits ModelCommand

        Private ReadOnly _column As ColumnBase
        Private ReadOnly _row As Row
        Private ReadOnly _value As Object

        Public Sub New(column As ColumnBase, row As Row, value As Object)
            _column = column
            _row = row
            _value = value
        End Sub

        Friend Overrides Sub Execute()
            _row.Cells.Add(_column.Key, _value)
        End Sub

    End Class

    Public Class SetCellValuesString
        Inherits SetCellValues

        Public Sub New(column As ColumnBase, row As Row, value As String)
            MyBase.New(column, row, value)
        End Sub

    End Class

    ''' <summary>
    ''' Runs model commands; an undo scope groups them into one step.
    ''' </summary>
    Public Class CommandEngine

        Public Shared Function Create() As CommandEngine
            Return New CommandEngine
        End Function

        Public ReadOnly Property IsInUndoScope As Boolean

        Public Sub BeginUndoScope()
            _IsInUndoScope = True
        End Sub

        Public Sub EndUndoScope()
            _IsInUndoScope = False
        End Sub

        Public Sub DoModelCommandWithUndo(model As Model, command As ModelCommand)
            command.Execute()
        End Sub

    End Class

End Namespace
