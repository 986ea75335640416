Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj

Namespace Lorrevan.Prototypes
Partial Public Class toolWeightWatcher
  Implements Layers.ITemplateModule2

  Public ReadOnly Property [Guid] As Guid Implements Layers.ITemplateModule2.Guid
    Get
      Return New Guid(ToolGuids.WeightWatcher)
    End Get
  End Property

  Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
    Get
      Return "2. Calculate Weight"
    End Get
  End Property

  Public ReadOnly Property OldNames As ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
    Get
      Return Nothing 'No old names
    End Get
  End Property

  Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
    Get
      Return "Calculates and assigns Weight to Elements."
    End Get
  End Property

  Public ReadOnly Property Image As Bitmap Implements Layers.ITemplateModule2.Image
    Get
      Return My.Resources.scale_bim_64
    End Get
  End Property

  Public ReadOnly Property Enabled As Boolean Implements Layers.ITemplateModule2.Enabled
    Get
      Dim normal As Boolean = True

      If Not LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, normal) Then Return False

      ' Both the licence date and the version check must pass.
      If Not LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, normal) Then
        Return False
      End If

      Return True
    End Get
  End Property

  Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
    Get
      Return False
    End Get
  End Property

  Public Sub Apply(modelView As DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply
    ' The weight identity is keyed by "bim" and this tool's Name. Changing Name changes the
    ' identity that weights are written to.
    Dim identityWeight = modelView.Model.Cube.Identities.Add("bim", Me.Name, String.Empty, IdentificationSource.UserGenerated)

    ' Only in-scope rows are processed, not just the selection.
    For Each row As DataModelView.RowView In modelView.InScopeRows
      UpdateWeight(identityWeight, row.ModelRow)
    Next
  End Sub

  ''' <summary>
  ''' Returns the volume of the axis-aligned bounding box in cubic metres, not the solid's own
  ''' volume. Rotated or non-box shapes therefore come out larger.
  ''' </summary>
  Private Function GetBoundingBoxVolume(actor As ReferenceGeometry.Actor3D) As Double
    Dim unit = actor.ParentReferenceGeometry.LengthUnit
    Dim meter = New LengthUnit(DimensionalUnitName.Meter)
    'Calculate the bounding box of the object.
    Dim boundingBox = actor.AABB
    ' Each extent is converted to metres before multiplying, so the result scales correctly. For
    ' example, 2000 × 300 × 500 mm gives 2 × 0.3 × 0.5 = 0.3 m³.
    Dim length = Application.UnitUtility.ConvertMeasureValue(boundingBox.XMax - boundingBox.XMin, unit, meter)
    Dim width = Application.UnitUtility.ConvertMeasureValue(boundingBox.YMax - boundingBox.YMin, unit, meter)
    Dim height = Application.UnitUtility.ConvertMeasureValue(boundingBox.ZMax - boundingBox.ZMin, unit, meter)
    ' A flat element with zero extent on any axis gives a volume of 0.
    Return length * width * height
  End Function

  Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
    Get
      Return True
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

End Class
End Namespace
