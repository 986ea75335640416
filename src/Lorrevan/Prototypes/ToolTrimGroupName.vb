Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj
Imports Classifications

Namespace Lorrevan.Prototypes
Public Class ToolTrimGroupName
  Implements Layers.ITemplateModule2
  Implements IWithModuleConfiguration
  Private _configuration As ModuleConfiguration

  Public ReadOnly Property [Guid] As Guid Implements Layers.ITemplateModule2.Guid
    Get
      Return New Guid(ToolGuids.TrimGroupName)
    End Get
  End Property

  Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
    Get
      Return "Trim Group Name"
    End Get
  End Property

  Public ReadOnly Property OldNames As ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
    Get
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
    Get
      Return "Removes a part of classification name from group name."
    End Get
  End Property

  Public ReadOnly Property Image As Bitmap Implements Layers.ITemplateModule2.Image
    Get
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property Enabled As Boolean Implements Layers.ITemplateModule2.Enabled
    Get
      Dim normal As Boolean = True
      If Not LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, normal) Then Return False

      Return LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, normal)
    End Get
  End Property

  Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
    Get
      Return False
    End Get
  End Property

  Public Sub Apply(modelView As DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply
    Dim classificationPattern As String = String.Empty
    Dim groupPattern As String = String.Empty

    Dim classification As Identification.ClassificationBase = Nothing

    ' The return values are ignored. A missing key leaves the pattern as an empty string.
    Configuration.TryGetValue("Classification", classificationPattern)
    Configuration.TryGetValue("GroupPattern", groupPattern)

    ' An empty classification falls back to "IfcElementAssembly".
    If String.IsNullOrWhiteSpace(classificationPattern) Then
      classificationPattern = "IfcElementAssembly"
    End If

    ' Without a pattern there is nothing to remove, so no group is touched.
    If String.IsNullOrWhiteSpace(groupPattern) Then
      Exit Sub
    End If

    classification = ClassificationResolver.ResolveClassification(classificationPattern, modelView.Cube)
    ' An unresolved classification ends the run without any message.
    If classification Is Nothing Then Exit Sub

    'Efficient group type lookup
    For Each rowgroup In modelView.Model.Groups.GetGroupsByClassification(classification, True)
      'Check if exists before assign new value to avoid triggering OnTableChanged
      Dim originalName As String = rowgroup.Name
      ' groupPattern is a regular expression, and every match is removed. For example, "^AS-"
      ' turns "AS-101" into "101". Literal special characters need escaping, and an invalid
      ' pattern throws ArgumentException.
      Dim newName As String = System.Text.RegularExpressions.Regex.Replace(originalName, groupPattern, String.Empty)

      If newName = originalName Then
        Continue For
      End If
      ' Renames cannot be undone, because IsUndoable is False.
      rowgroup.Name = newName
    Next

  End Sub

  Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
    Get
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
        _configuration = New ModuleConfiguration
        ' Only GroupPattern is pre-added so it shows up for the user to fill in. Until it has a
        ' value, Apply does nothing.
        _configuration.Add("GroupPattern")
      End If

      Return _configuration
    End Get
  End Property
End Class
End Namespace
