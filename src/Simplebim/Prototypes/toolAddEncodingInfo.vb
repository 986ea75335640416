' Defines a template module that tags each in-scope row of a model view with a summary of how its
' text values are encoded. Apply first makes sure the cube has two identities. It then makes sure
' each in-scope table has two TTS-key columns classified under CCI-02. Next it walks each row's
' in-scope string columns and folds each cell's detected encoding into one value per row. The row
' gets that value plus a comma-separated list of the columns whose text was not numeric.
Imports Belritro.SimpleBIM.Developer.Core.DataCube
Imports Belritro.SimpleBIM.Developer.Core.DataCube.Identification
Imports Belritro.SimpleBIM.Developer.Core.DataCube.DataModel
Imports Belritro.SimpleBIM.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Simplebim.Prototypes
Public Class toolAddEncodingInfo : Implements ITemplateModule2
  Private _useIfc4 As Boolean
  Public ReadOnly Property Guid As System.Guid Implements ITemplateModule2.Guid
    Get
      Return New System.Guid("F151A7BC-70A8-4451-B42B-0815CC728783")
    End Get
  End Property

  Public ReadOnly Property Name As String Implements ITemplateModule2.Name
    Get
      Return "Add encoding info"
    End Get
  End Property

  Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements ITemplateModule2.OldNames
    Get
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property Description As String Implements ITemplateModule2.Description
    Get
      Return "Add encoding info based on CCI-02 to a model view"
    End Get
  End Property

  Public ReadOnly Property Image As System.Drawing.Bitmap Implements ITemplateModule2.Image
    Get
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property Enabled As Boolean Implements ITemplateModule2.Enabled
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property IsUndoable As Boolean Implements ITemplateModule2.IsUndoable
    Get
      ' Apply records no undo information of its own, so the module reports itself as not
      ' undoable.
      Return False
    End Get
  End Property

  Public Sub Apply(modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView) Implements ITemplateModule2.Apply

    Dim encoding As Belritro.Simplebim.Developer.Core.StringEncoding
    Dim detectedEncoding As Belritro.Simplebim.Developer.Core.StringEncoding
    Dim encodingColumnIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase = Nothing
    Dim namesColumnIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase = Nothing
    Dim encodingColumnIdentityKey As String = "ColumnEncoding"
    Dim namesColumnIdentityKey As String = "EncodedColumnNames"
    Dim encodingColumn As DataModel.ColumnBase = Nothing
    Dim namesColumn As DataModel.ColumnBase = Nothing
    encoding = Nothing

    ' Identities are looked up by key first, so repeated runs reuse the existing identity instead
    ' of adding a second one with the same key.
    If Not modelView.Cube.Identities.TryGetValue(encodingColumnIdentityKey, encodingColumnIdentity) Then
      encodingColumnIdentity = modelView.Cube.Identities.Add(encodingColumnIdentityKey, "ColumnEncoding")
    End If
    If Not modelView.Cube.Identities.TryGetValue(namesColumnIdentityKey, namesColumnIdentity) Then
      namesColumnIdentity = modelView.Cube.Identities.Add(namesColumnIdentityKey, "EncodedColumnNames")
    End If

    ' The CCI-02 classification identity is fetched once and attached to every column this module
    ' creates, in any table.
    Dim columnClassificationIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase = Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity("CCI-02", modelView.Model)
    For Each tv As DataModelView.TableView In modelView.InScopeTables
      ' A column already present from an earlier run is reused as it is; only newly added columns
      ' get the classification. encodingColumn and namesColumn are reassigned per table, so the
      ' row writes below target this table's columns.
      If Not tv.ModelTable.TryGetColumn(encodingColumnIdentityKey, encodingColumn) Then
        encodingColumn = tv.ModelTable.Columns.Add(encodingColumnIdentity, Columns.ColumnType.TTSKey)
        encodingColumn.Classifications.Add(columnClassificationIdentity)
      End If
      If Not tv.ModelTable.TryGetColumn(namesColumnIdentityKey, namesColumn) Then
        namesColumn = tv.ModelTable.Columns.Add(namesColumnIdentity, Columns.ColumnType.TTSKey)
        namesColumn.Classifications.Add(columnClassificationIdentity)
      End If

      'set column encoding cell values, for every row, based on every inscope string column
      Dim stringValue As String
      Dim cell As DataModel.Cell
      For Each rv As DataModelView.RowView In tv.InScopeRows
        ' Reset for each row; Nothing here is the enum's default value, and it marks that no
        ' non-empty string cell has been folded in yet.
        encoding = Nothing
        Dim columnNames As String = String.Empty
        For Each cv As DataModelView.ColumnView In tv.InScopeColumns
          If TypeOf cv.ModelColumn Is Columns.StringColumn Then
            cell = rv.Cells(cv.Key)
            If cell.HasNonEmptyValue Then
              stringValue = cell.Value.ToString
              detectedEncoding = Belritro.Simplebim.Developer.Core.Application.GetStringEncoding(stringValue)
              ' Only non-Numeric values add their column to the list, so columns detected as
              ' Alphabetic, Numeric and Mixed list the first and third names.
              If detectedEncoding <> Belritro.Simplebim.Developer.Core.StringEncoding.Numeric Then
                If Not String.IsNullOrEmpty(columnNames) Then
                  columnNames &= ", "
                End If
                columnNames &= cv.Name
              End If
              ' Mixed is final, Alphabetic overrides anything but Mixed, and Numeric replaces only
              ' a value other than Alphabetic; any other detected value leaves the row's encoding
              ' unchanged. Tracing Numeric, Alphabetic, Numeric gives Numeric, then Alphabetic,
              ' and Alphabetic stays.
              If encoding <> Belritro.Simplebim.Developer.Core.StringEncoding.Mixed Then
                If encoding = Nothing Then
                  encoding = detectedEncoding
                ElseIf detectedEncoding = Belritro.Simplebim.Developer.Core.StringEncoding.Mixed Then
                  encoding = Belritro.Simplebim.Developer.Core.StringEncoding.Mixed
                ElseIf detectedEncoding = Belritro.Simplebim.Developer.Core.StringEncoding.Alphabetic Then
                  encoding = Belritro.Simplebim.Developer.Core.StringEncoding.Alphabetic
                ElseIf encoding <> Belritro.Simplebim.Developer.Core.StringEncoding.Alphabetic Then
                  If detectedEncoding = Belritro.Simplebim.Developer.Core.StringEncoding.Numeric Then
                    encoding = Belritro.Simplebim.Developer.Core.StringEncoding.Numeric
                  End If
                End If
              End If
            End If
          End If
        Next

        'Finally set the encoding and the names of the non-numeric columns
        rv.ModelRow.Cells.Add(encodingColumn.Key, encoding.ToString)
        ' The encoding cell above is written for every row, even one without non-empty string
        ' cells, where it holds the default value's text. The names cell is removed when nothing
        ' non-numeric was found, so a list from an earlier run does not linger.
        If Not String.IsNullOrEmpty(columnNames) Then
          rv.ModelRow.Cells.Add(namesColumn.Key, columnNames)
        Else
          rv.ModelRow.Cells.Remove(namesColumn.Key)
        End If
      Next
    Next
  End Sub

  ''' <summary>
  ''' Reported True unconditionally, whether or not Apply actually altered any cell.
  ''' </summary>
  Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule2.ModelChanged
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule2.ModelViewChanged
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule2.ReferenceGeometryChanged
    Get
      ' Apply changes only columns and cell values, never geometry.
      Return False
    End Get
  End Property
End Class
End Namespace
