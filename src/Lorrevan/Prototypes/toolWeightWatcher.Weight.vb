Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Lorrevan.Prototypes
Partial Public Class toolWeightWatcher

  ''' <summary>
  ''' Density of steel in kg/m³.
  ''' </summary>
  Private Const SteelDensity As Double = 7850

  ''' <summary>
  ''' Writes the weight of the row's 3D geometry, the bounding-box volumes of its actors times the
  ''' density of steel, to the weight identity's column. Rows without 3D geometry are left alone.
  ''' </summary>
  Private Sub UpdateWeight(identity As IdentityBase, row As Row)
    If Not row.HasReferenceGeometry3D Then Exit Sub

    Dim column As ColumnBase = Nothing
    If Not row.Table.TryGetColumn(identity, column) Then
      column = row.Table.Columns.Add(identity, DataModel.Columns.ColumnType.Numeric)
    End If

    Dim geometry = row.Table.Model.ReferenceGeometry3D
    Dim volume As Double = 0
    For Each actorKey In geometry.GetActorsReferencedByRow(row)
      volume += GetBoundingBoxVolume(geometry.Actors(actorKey))
    Next

    row.Cells.Add(column.Key, volume * SteelDensity)
  End Sub

End Class
End Namespace
