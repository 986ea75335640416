Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj

Namespace Lorrevan.Prototypes
Public Class toolSaveGuids
  Implements Layers.ITemplateModule2
  Implements IWithModuleConfiguration
  Private _configuration As ModuleConfiguration

  Public ReadOnly Property [Guid] As Guid Implements Layers.ITemplateModule2.Guid
    Get
      Return New Guid(ToolGuids.SaveGuids)
    End Get
  End Property

  Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
    Get
      Return "Save selected row combined Guids"
    End Get
  End Property

  Public ReadOnly Property OldNames As ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
    Get

      Dim list As New List(Of String)
      list.Add("Save selected Guids")
      Return list.AsReadOnly
    End Get
  End Property

  Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
    Get
      Return "Save row combined Guids"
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
      Return True
    End Get
  End Property

  Public Sub Apply(modelView As DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply
    Dim count As Integer = 0
    Dim StringValue As String = Nothing
    Dim column As DataModel.ColumnBase = Nothing
    Dim silent As Boolean = False

    Dim filename As String = Nothing

    Dim sfd As System.Windows.Forms.SaveFileDialog
    Dim ok As System.Windows.Forms.DialogResult

    ' The mere presence of a "Silent" or "Automatic" key switches to non-interactive mode. Their
    ' values are not read. No dialog is shown, and the file name must come from configuration.
    If Configuration.Contains("Silent") OrElse Configuration.Contains("Automatic") Then
      silent = True
    End If

    If silent Then
      ' In silent mode a missing FileName stops the run before any rows are gathered.
      If Not Configuration.TryGetValue("FileName", filename) Then
        Application.ReportError(String.Format("{0}: file name is not configured.", Me.Name))
        Return
      End If
    End If

    Dim guidId As Identification.IdentityBase = modelView.Cube.Identities(Identification.BuiltinIdentity.UserDefinedIdentifier)

    Dim modelPlayer As SingleModelPlayer = Broker.ModelPlayer

    Dim selectedRowViews As New DataModelView.RowViewCollection

    ' Silent mode takes every filtered-in row that has reference geometry, from tables that carry
    ' the user-defined identifier column. Interactive mode uses the current selection instead.
    If silent Then
      For Each tView In modelView.FilteredInTables
        If tView.ModelTable.TryGetColumn(guidId, column) Then
          For Each rowview In tView.FilteredInRows
            If rowview.HasReferenceGeometry Then
              selectedRowViews.Add(rowview)
            End If
          Next
        End If
      Next
    ElseIf modelPlayer.RowViewSelection.Count > 0 Then
      ' A row selection takes precedence. The table selection is used only when no single row is
      ' selected.
      For Each rowview In modelPlayer.RowViewSelection
        If rowview.ModelRow.HasReferenceGeometry3D AndAlso rowview.Table.ModelTable.Columns.Contains(guidId.Key) Then
          selectedRowViews.Add(rowview)
        End If
      Next
    ElseIf modelPlayer.TableViewSelection.Count > 0 Then
      For Each tView In modelPlayer.TableViewSelection
        If tView.ModelTable.Columns.Contains(guidId.Key) Then
          ' A selected table contributes all of its in-scope rows, not only the filtered-in ones.
          For Each rowview In tView.InScopeRows
            If rowview.ModelRow.HasReferenceGeometry3D Then
              selectedRowViews.Add(rowview)
            End If
          Next
        End If
      Next
    End If

    Dim rowSelectionCount = selectedRowViews.Count
    ' If nothing was gathered, the run ends here, before the dialog, so no empty file is written.
    If rowSelectionCount = 0 Then
      Application.ReportInformation("No rows to save.")
      Exit Sub
    End If

    If Not silent Then
      sfd = New System.Windows.Forms.SaveFileDialog

      sfd.Title = "Select file for saving GUIDs"
      sfd.OverwritePrompt = True
      sfd.DefaultExt = "csv"
      sfd.Filter = "csv files (*.csv)|*.csv"
      sfd.AddExtension = True

      ok = sfd.ShowDialog()

      If ok = System.Windows.Forms.DialogResult.OK Then

        filename = sfd.FileName
      End If
      sfd = Nothing
    End If

    ' A cancelled dialog leaves filename as Nothing, so nothing is written.
    If String.IsNullOrWhiteSpace(filename) Then
      Return
    End If

    Dim engine As IncludeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)

    Dim fileContents As New Text.StringBuilder

    For Each rowView In selectedRowViews
      ' Rows whose identifier value cannot be read as a string are skipped and not counted. The
      ' reported count can therefore be lower than rowSelectionCount.
      If rowView.ModelRow.Table.TryGetColumn(guidId, column) Then
        If rowView.ModelRow.Helper.TryGetString(column, StringValue) Then
          ' Newlines go only between values, with no header and no trailing newline. For example,
          ' three GUIDs are separated by two line breaks.
          If fileContents.Length <> 0 Then
            fileContents.Append(Environment.NewLine)
          End If

          fileContents.Append(StringValue)
          count += 1
        End If
      End If
    Next

    ' This overwrites an existing file. In silent mode there is no overwrite prompt.
    System.IO.File.WriteAllText(filename, fileContents.ToString())

    Application.ReportInformation($"{count} guids are saved to {filename}")

  End Sub

  Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
    Get
      Return False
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

  Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
    Get
      ' A new configuration starts empty, so silent mode stays off until a key is added.
      If _configuration Is Nothing Then
        _configuration = New ModuleConfiguration
      End If
      Return _configuration
    End Get
  End Property
End Class
End Namespace
