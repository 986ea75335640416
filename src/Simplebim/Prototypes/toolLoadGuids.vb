' Marks model objects whose GUID identity values appear in a text file, either by selecting them
' or by classifying them as included, excluded or not decided yet. Apply runs unattended when the
' module configuration holds the prototype or GUIDs key, taking the file name and action from it;
' otherwise it asks the user for a CSV file and uses the Select action. The file text is scanned
' with a regex held in resources. GetRows queries the model for each match, GetResult keeps only
' rows in the view's scope, and Apply then keeps only rows with reference geometry.
' ModelViewChanged reports whether Apply wrote a classification.
Imports Belritro.Simplebim
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Simplebim.Prototypes
''' <summary>
''' The only state that changes between calls is the model-view-changed flag set by Apply and the
''' configuration that is created on first access.
''' </summary>
Public Class toolLoadGuids : Implements Layers.ITemplateModule2, IWithModuleConfiguration

#Region "ITemplateModule2"

    Public ReadOnly Property Guid As Guid Implements Layers.ITemplateModule2.Guid
        Get
            ' The resource string is parsed on every read, so a malformed value makes this getter
            ' throw.
            Return New Guid(My.Resources.ModuleGuid_toolLoadGuids)
        End Get
    End Property

    Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
        Get
            Return My.Resources.ModuleName_toolLoadGuids
        End Get
    End Property

    Public ReadOnly Property OldNames As ObjectModel.ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
        Get
            ' A new list is built on each read, so callers never share or change one collection.
            Dim names As New List(Of String)
            names.Add(My.Resources.ModuleOldName_toolLoadGuids)
            Return names.AsReadOnly
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
        Get
            Return My.Resources.ModuleDescription_toolLoadGuids
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements Layers.ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements Layers.ITemplateModule2.Enabled
        Get
            Dim showMessage As Boolean = True
            ' Both licence checks must pass. A failed release-date check returns False before the
            ' version check runs.
            If Licensing.LicenseChecker.IsLicenseDateValid(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetReleaseDate(), Name, showMessage) = False Then
                Return False
            End If
            If Licensing.LicenseChecker.CheckVersionCompatibility(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetVersion(), Name, showMessage) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
        Get
            Return True
        End Get
    End Property

    Public Sub Apply(modelView As DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply
        Dim configured As Boolean = False
        Dim configFilename As String = Nothing
        Dim configAction As String = Nothing
        ' Either key switches to unattended mode. With neither key the user picks the file and the
        ' action is Select.
        If Configuration.Contains(My.Resources.ModuleConfiguration_Prototype) OrElse Configuration.Contains(My.Resources.ModuleConfiguration_Guids) Then
            configured = True
        End If
        If configured Then
            ' A configured run with no file name reports an error and stops before any file is
            ' read.
            If Configuration.TryGetValue(My.Resources.ModuleConfiguration_Filename, configFilename) = False Then
                Application.ReportError(String.Format(My.Resources.ModuleMessageErrorMissingConfiguration, Name))
                Return
            End If
            ' A missing action is reported and falls back to Include.
            If Configuration.TryGetValue(My.Resources.ModuleConfiguration_ModuleAction, configAction) = False Then
                Application.ReportInformation(String.Format(My.Resources.ModuleMessageInformationNoGuidsFound, Name))
                configAction = My.Resources.Action_Include
            End If
        Else
            configAction = My.Resources.Action_Select
        End If
        Dim result As New DataModelView.RowViewCollection
        If configured = False Then
            Dim ofd1 As New OpenFileDialog
            With ofd1
                .Title = My.Resources.ModuleTitleFileBrowserDialog
                .DefaultExt = My.Resources.FileExtension_csv
                .Filter = My.Resources.FileFilter_csv
                .AddExtension = True
            End With
            ' Cancelling the dialog leaves configFilename Nothing. The file block is then skipped
            ' and the run ends with the nothing-found message.
            If ofd1.ShowDialog() = DialogResult.OK Then
                configFilename = ofd1.FileName
            End If
            ofd1 = Nothing
        End If
        If String.IsNullOrWhiteSpace(configFilename) = False Then
            Dim resultString As String
            ' The whole file is read into memory, and the regex runs over the raw text. Columns
            ' and delimiters play no part: any text matching the pattern anywhere counts.
            Using input As New StreamReader(configFilename)
                resultString = input.ReadToEnd()
            End Using

            Dim regexPattern As String = My.Resources.ModuleConfiguration_RegexMatchGuid
            Dim matches As MatchCollection = Regex.Matches(resultString, regexPattern)
            If matches.Count = 0 Then
                Application.ReportWarning(My.Resources.ModuleMessageWarningNoGuidsMatchingRegexFoundInInputFile & configFilename)
                Return
            End If
            Dim guidList As New List(Of String)
            For Each m As Match In matches
                ' Matches are trimmed but not de-duplicated. Each one becomes its own query in
                ' GetRows, and the results are merged there.
                guidList.Add(m.Value.Trim())
            Next
            Dim identity As IdentityBase = modelView.Cube.Identities(My.Resources.Identity_GUID)
            Dim found As DataModelView.RowViewCollection = GetResult(guidList, identity, modelView)
            For Each rowView As DataModelView.RowView In found
                ' Rows that are found but have no reference geometry are dropped. For example, if
                ' three rows match and one has no geometry, result.Count is 2.
                If rowView.ModelRow.HasReferenceGeometry Then
                    result.Add(rowView)
                End If
            Next
            ' The action is upper-cased and stripped of spaces before it is compared with the
            ' resource values. An action matching no case changes nothing and leaves the flag
            ' unset, but the count message is still shown.
            Select Case configAction.ToUpper.Trim.Replace(" ", "")
                Case My.Resources.Action_Select
                    ' Selection alone does not set the model-view-changed flag. Only the
                    ' classification branches set it.
                    Broker.ModelPlayer.SetRowViewSelection(result)
                Case My.Resources.Action_Include
                    IncludeExcludeEngine.ClassifyRowViewsAsIncluded(result)
                    _OverwriteModelViewChanged = True
                Case My.Resources.Action_Exclude
                    IncludeExcludeEngine.ClassifyRowViewsAsExcluded(result)
                    _OverwriteModelViewChanged = True
                Case My.Resources.Action_Decide, My.Resources.Action_RowSelection
                    IncludeExcludeEngine.ClassifyRowViewsAsNotDecideYet(result)
                    _OverwriteModelViewChanged = True
            End Select
        End If
        ' This is also reached when no file was chosen, because result stays empty.
        If result.Count = 0 Then
            Application.ReportInformation(My.Resources.ModuleOverrule_NothingFound)
            Return
        End If
        Application.ReportInformation(String.Format(My.Resources.ModuleInformation_Found, result.Count, configAction))
    End Sub

    Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
        Get
            ' The module only selects or classifies row views and never edits the model, so this
            ' is always False.
            Return False
        End Get
    End Property

    Public ReadOnly Property ModelViewChanged As Boolean Implements Layers.ITemplateModule2.ModelViewChanged
        Get
            Return _OverwriteModelViewChanged
        End Get
    End Property

    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements Layers.ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property

#End Region

#Region "IWithModuleConfiguration"

    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' Lazy creation means Configuration never returns Nothing. The host can therefore fill
            ' it before Apply reads it.
            If _Configuration Is Nothing Then
                _Configuration = New ModuleConfiguration
            End If
            Return _Configuration
        End Get
    End Property
    Private _OverwriteModelViewChanged As Boolean
    Private _Configuration As ModuleConfiguration

#End Region

    ''' <summary>
    ''' Runs one model query per value, using the Contains operator on the identity. A value that is
    ''' part of a longer identity value therefore also matches. The per-value results are merged
    ''' into one collection.
    ''' </summary>
    Private Function GetRows(values As IEnumerable(Of String), identity As IdentityBase, model As DataModel.Model) As Query.RowCollection
        Dim result As New Query.RowCollection
        Dim valueQueryItem As StringValueQueryItem
        For Each value In values
            valueQueryItem = New StringValueQueryItem(identity, StringOperator.Contains, True, value)
            Dim modelRowQuery As New ModelRowQuery(model)
            modelRowQuery.AddQueryItem(valueQueryItem)
            Dim queryResult As Query.RowCollection = DataCube.Query.Engine.Run(modelRowQuery)
            ' Empty query results are skipped rather than merged.
            If queryResult.Count > 0 Then
                result.Merge(queryResult)
            End If
        Next
        Return result
    End Function

    Private Function GetResult(guids As IEnumerable(Of String), identity As IdentityBase, modelView As DataModelView.ModelView) As DataModelView.RowViewCollection
        ' resultRow is reused as the out target on each call to TryGetInScopeRow.
        Dim resultRow As DataModelView.RowView = Nothing
        Dim rows As Query.RowCollection = GetRows(guids, identity, modelView.Model)
        Dim result As New DataModelView.RowViewCollection
        For Each row In rows
            ' Model rows with no in-scope row view in this model view are dropped silently, so the
            ' result can be smaller than the set of rows found.
            If modelView.TryGetInScopeRow(row.Reference, resultRow) Then
                result.Add(resultRow)
            End If
        Next
        Return result
    End Function

End Class
End Namespace
