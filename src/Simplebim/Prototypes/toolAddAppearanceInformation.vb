Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Simplebim.Prototypes
Public Class toolAddAppearanceInformation
    Implements DataCube.Layers.ITemplateModule2


#Region "Constructor"
  Public Sub New()
    MyBase.New()
  End Sub
#End Region

  Public ReadOnly Property Guid As System.Guid Implements DataCube.Layers.ITemplateModule2.Guid
    Get
      Return New System.Guid("ab1be08d-a5c9-41d6-8268-922e422f0cda")
    End Get
  End Property
  Public ReadOnly Property Name As String Implements DataCube.Layers.ITemplateModule2.Name
    Get
      Return "Tool Add Appearance Information"
    End Get
  End Property

  Public ReadOnly Property Description As String Implements DataCube.Layers.ITemplateModule2.Description
    Get
      Return "Add new columns to Tables that are source of 3D reference geometry"
    End Get
  End Property

  Public ReadOnly Property Image As System.Drawing.Bitmap Implements DataCube.Layers.ITemplateModule2.Image
    Get
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property Enabled As Boolean Implements DataCube.Layers.ITemplateModule2.Enabled
    Get
      Dim notifyUser As Boolean = True
      ' The licence date is checked first and the version second. Both checks must pass for the
      ' add-in to be enabled.
      If Not Licensing.LicenseChecker.IsLicenseDateValid(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetReleaseDate(), Name, notifyUser) Then
        Return False
      ElseIf Licensing.LicenseChecker.CheckVersionCompatibility(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetVersion(), Name, notifyUser) Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property IsUndoable As Boolean Implements DataCube.Layers.ITemplateModule2.IsUndoable
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property OldNames As ReadOnlyCollection(Of String) Implements DataCube.Layers.ITemplateModule2.OldNames
    Get
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Add Template Specific Logic in this method
  ''' </summary>
  Public Sub Apply(ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView) Implements DataCube.Layers.ITemplateModule2.Apply
    Dim columnAppearance As DataModel.ColumnBase = Nothing
    Dim columnOpacity As DataModel.ColumnBase = Nothing
    Dim inScopeColumn As DataModelView.ColumnView = Nothing
    Dim colorBase As System.Nullable(Of System.Drawing.Color) = Nothing
    Dim transparencyBase As System.Nullable(Of Transparency) = Nothing
    Dim eventsWereSuspended As Boolean

    ' Events are suspended only when the caller has not already done so; if the caller did, the
    ' caller stays responsible for resuming them, so this method never resumes events it did not
    ' suspend.
    If (modelView.Model.IsSuspendedEvents = False) Then
      eventsWereSuspended = False
      modelView.Model.SuspendEvents(True)
    Else
      eventsWereSuspended = True
    End If

    Try
      Dim identityAppearance As IdentityBase = modelView.Cube.Identities.Add("FabricationItem", "Appearance", "Appearance Color", DC.Identities.GetBelritroIdenitificationSource(modelView.Cube))
      identityAppearance.Metadata.SetItem("CimFMAppGreen")

      Dim identityOpacity As IdentityBase = modelView.Cube.Identities.Add("FabricationItem", "AppearanceRed", "Appearance Red", DC.Identities.GetBelritroIdenitificationSource(modelView.Cube))
      identityOpacity.Metadata.SetItem("CimFMAppGreen")

      For Each table As DataModelView.TableView In modelView.InScopeTables

        Dim modelTable As DataModel.Table = table.ModelTable

        ' The column is created and classified only on the first run. Later runs reuse the
        ' existing column and only rewrite its cells.
        If Not modelTable.TryGetColumn(identityAppearance, columnAppearance) Then
          columnAppearance = modelTable.Columns.Add(identityAppearance, DataModel.Columns.ColumnType.Text) 'Adds Column If Not Exists

          ' A new column is not shown until it is explicitly included in the view.
          If modelView.TryGetInScopeColumn(columnAppearance.Key, inScopeColumn) Then
            Belritro.Simplebim.Editor.Core.Common.IncludeExcludeEngine.IncludeColumnView(inScopeColumn)
          End If

          columnAppearance.Classifications.Add(DC.Classifications.GetClassification("Operation", modelTable.Cube)) 'adding classificaiton to column
        End If

        If Not modelTable.TryGetColumn(identityOpacity, columnOpacity) Then
          ' The identity is named AppearanceRed, but its column receives the opacity percentage.
          columnOpacity = modelTable.Columns.Add(identityOpacity, DataModel.Columns.ColumnType.Numeric) 'Adds Column If Not Exists

          If modelView.TryGetInScopeColumn(columnOpacity.Key, inScopeColumn) Then
            Belritro.Simplebim.Editor.Core.Common.IncludeExcludeEngine.IncludeColumnView(inScopeColumn)
          End If

          'Start Adding Classification----
          columnOpacity.Classifications.Add(DC.Classifications.GetClassification("Operation", modelTable.Cube)) 'adding classificaiton to column
          'End Adding Classification----
        End If

        'Start Adding Color Information----
        For Each row As DataModelView.RowView In table.InScopeRows
          Dim modelRow As DataModel.Row = row.ModelRow
          ' Reset the values for every row so that a previous row's colour or transparency cannot
          ' carry over.
          colorBase = Nothing
          transparencyBase = Nothing
          Dim isMixedColor As Boolean = False
          Dim isMixedTransparency As Boolean = False

          If modelRow.HasReferenceGeometry3D Then
            Dim actor3DKeys As Actor3DKeyCollection = modelView.GetActors3DReferencedByRow(row)

            For Each actorKey As Actor3DKey In actor3DKeys
              Dim actor As Actor3D = modelView.Model.ReferenceGeometry3D.Actors(actorKey)

              For Each geom3DLeafNode As Geometry3DLeafNode In actor.TopNode.GetLeafNodes
                Dim appearanceInfo As ReferenceGeometry.Appearance3DInfo = row.GetAppearance3DNodeInfo(geom3DLeafNode.Key)

                ' Once a mismatch is found, stop comparing; the base stays Nothing for the rest of
                ' the row's leaves.
                If Not isMixedColor Then
                  If colorBase.HasValue Then
                    If Not appearanceInfo.ColorEquals(colorBase.Value) Then
                      isMixedColor = True
                      colorBase = Nothing
                    End If
                  Else
                    ' The first leaf node seen sets the reference value that every later leaf is
                    ' compared against.
                    colorBase = appearanceInfo.Color
                  End If
                End If

                If Not isMixedTransparency Then
                  If transparencyBase.HasValue Then
                    If Not (appearanceInfo.Transparency = transparencyBase) Then
                      isMixedTransparency = True
                      transparencyBase = Nothing
                    End If
                  Else
                    transparencyBase = appearanceInfo.Transparency
                  End If
                End If
              Next
            Next
          End If

          If colorBase.HasValue Then
            ' Only R, G and B are written and alpha is ignored. For example, orange is stored as
            ' "(255,128,0)".
            modelRow.Cells.Add(columnAppearance.Key, String.Format("({0},{1},{2})", colorBase.Value.R, colorBase.Value.G, colorBase.Value.B))
          Else
            ' Remove the cell for rows with no 3D geometry or with mixed colours, so a value from
            ' an earlier run does not stay behind.
            modelRow.Cells.Remove(columnAppearance.Key)
          End If

          If transparencyBase.HasValue Then
            ' The opacity percentage is the inverse of transparency. For example, a transparency
            ' whose Value is 0.25 gives 100 - 25 = 75. CInt rounds halves to even.
            modelRow.Cells.Add(columnOpacity.Key, 100 - CInt(transparencyBase.Value.Value * 100))
          Else
            ' Mixed or missing transparency clears the opacity cell for the same reason.
            modelRow.Cells.Remove(columnOpacity.Key)
          End If
        Next
        'End Adding Color Information----
      Next

    Catch ex As Exception 'encapsulate model exception!

      ' Resume events before rethrowing, so that a failure does not leave the model with events
      ' suspended by this call.
      If eventsWereSuspended = False Then
        modelView.Model.ResumeEvents()
      End If
      Throw ex
    End Try

    ' Same rule on success: resume only if this call did the suspending.
    If (eventsWereSuspended = False) Then
      modelView.Model.ResumeEvents()
    End If

  End Sub


  Public ReadOnly Property ModelChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ModelChanged
    Get
      ' Apply writes and removes cells, so the model always changes.
      Return True
    End Get
  End Property

  Public ReadOnly Property ModelViewChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ModelViewChanged
    Get
      ' Apply may include the columns it creates in the view.
      Return True
    End Get
  End Property

  Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ReferenceGeometryChanged
    Get
      Return False
    End Get
  End Property


End Class
End Namespace
