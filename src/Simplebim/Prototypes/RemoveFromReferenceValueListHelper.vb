' Collects references to remove from one row's reference-value list in one column, then writes the
' shortened list back. The expected order is to construct with the row and column, call
' LoadReferenceValues to fetch the current list, call MarkReference for each row to drop, and then
' call WriteBackReferences. Equality and hashing depend only on the identity of the row and
' column, so a hashed collection keyed by helpers holds one helper per pair.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Simplebim.Prototypes

''' <summary>
''' Represents removing references from referencevaluelists
''' </summary>
Public Class RemoveFromReferenceValueListHelper
    Implements IEquatable(Of RemoveFromReferenceValueListHelper)

    Private _Row As Row
    Private _Column As ColumnBase
    Private _existingReferenceValueList As ReferenceValueList
    ''' <summary>
    ''' Only the keys are used, and the shown code always stores False as the value.
    ''' </summary>
    Private _references As Dictionary(Of ReferenceValue, Boolean)
    Private _isLoaded As Boolean

    Friend Sub New(referencedByRow As Row, column As ColumnBase)
        _Row = referencedByRow
        _Column = column
        _references = New Dictionary(Of ReferenceValue, Boolean)
    End Sub

    Friend Sub LoadReferenceValues()
        ' Loads at most once. Later calls keep whatever list the first call found, or whatever
        ' SetReferenceValueList stored.
        If _isLoaded Then
            Return
        End If

        _existingReferenceValueList = Nothing
        ' The field is cleared before the lookup so that a list from an earlier state is not
        ' reused.
        GetReferencedByRow().Helper.TryGetReferenceValueList(GetColumn(), _existingReferenceValueList)
        _isLoaded = True
    End Sub

    Friend Sub MarkReference(row As Row)
        ' Marking the same row twice is ignored, because Dictionary.Add would throw on an existing
        ' key.
        If _references.ContainsKey(row.Reference) = True Then
            Return
        End If

        _references.Add(row.Reference, False)
    End Sub

    Friend Sub WriteBackReferences()
        ' Example: with an existing list [A, B, C] and B marked, the row receives [A, C] with the
        ' original list type. If no list was loaded, an empty list is written instead.
        Dim newReferenceValueList As New ReferenceValueList()

        If _existingReferenceValueList IsNot Nothing Then
            newReferenceValueList = New ReferenceValueList(_existingReferenceValueList.Count, _existingReferenceValueList.ListType)
            For Each r As ReferenceValue In _existingReferenceValueList
                If GetProcessedValues().ContainsKey(r) = False Then
                    newReferenceValueList.Add(r)
                End If
            Next
        End If

        GetReferencedByRow().Cells.Add(GetColumn().Key, newReferenceValueList)
    End Sub

    Public Overrides Function GetHashCode() As Integer
        ' Consistent with Equals, so the same row and column objects give the same hash. Changing
        ' the row or column through the setters after adding the helper to a hashed collection
        ' breaks lookups of that helper.
        Return GetReferencedByRow().GetHashCode() Xor GetColumn().GetHashCode()
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse TypeOf obj IsNot RemoveFromReferenceValueListHelper Then
            Return False
        End If
        Return Me.Equals(DirectCast(obj, RemoveFromReferenceValueListHelper))
    End Function

    Public Overloads Function Equals(other As RemoveFromReferenceValueListHelper) As Boolean Implements IEquatable(Of RemoveFromReferenceValueListHelper).Equals
        ' These are reference-identity checks, not value comparisons.
        If Me.GetReferencedByRow() IsNot other.GetReferencedByRow() Then
            Return False
        End If

        If Me.GetColumn() IsNot other.GetColumn() Then
            Return False
        End If

        Return True
    End Function

    Friend Function GetReferencedByRow() As Row
        Return _Row
    End Function

    Friend Sub SetReferencedByRow(value As Row)
        _Row = value
    End Sub

    Friend Function GetColumn() As ColumnBase
        Return _Column
    End Function

    Friend Sub SetColumn(value As ColumnBase)
        _Column = value
    End Sub

    ''' <summary>   referencevaluelist to remove references from
    ''' </summary>
    Friend Function GetReferenceValueList() As ReferenceValueList
        Return _existingReferenceValueList
    End Function

    Friend Sub SetReferenceValueList(value As ReferenceValueList)
        _existingReferenceValueList = value
    End Sub

    Friend Function GetProcessedValues() As Dictionary(Of ReferenceValue, Boolean)
        Return _references
    End Function

    Friend Sub SetProcessedValues(value As Dictionary(Of ReferenceValue, Boolean))
        _references = value
    End Sub
End Class

End Namespace
