' Renames groups in a model view. Apply reads a classification, an old name and a new name from
' the module's configuration, resolves the classification through ClassificationResolver, and
' renames every group under it whose name matches the old one. ClassificationResolver maps a fixed
' set of keywords to classification keys and otherwise searches the classification tree by each
' node's Definition metadata. The mHasValue flag set during Apply is what ModelChanged and
' ModelViewChanged report, so those properties only become True after an Apply that renamed
' something. Enabled gates the module on two licence checks.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj
Imports Classifications

Namespace Simplebim.Prototypes
Public Class toolGroupRename
    Implements ITemplateModule2, IWithModuleConfiguration

    Public ReadOnly Property Guid As Guid Implements ITemplateModule2.Guid
        Get
            Return New Guid("{6F2AB5A0-BA60-4AC4-AE79-7C1C59F3EA0C}")
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ITemplateModule2.Name
        Get
            Return "&toolGroupRename"
        End Get
    End Property


    Public ReadOnly Property OldNames As ObjectModel.ReadOnlyCollection(Of String) Implements ITemplateModule2.OldNames
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ITemplateModule2.Description
        Get
            Return "Group naming"
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements ITemplateModule2.Enabled
        Get
            Dim showMessage As Boolean = True
            ' Returns True only when both the release-date check and the version-compatibility
            ' check pass, so failing either one disables the module.
            If LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, showMessage) Then
                If LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, showMessage) Then Return True
                Return False
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property IsUndoable As Boolean Implements ITemplateModule2.IsUndoable
        Get
            Return False
        End Get
    End Property

    Public Sub Apply(modelView As ModelView) Implements ITemplateModule2.Apply
        Dim pClass = String.Empty
        Dim pName = String.Empty
        Dim pNewName = String.Empty
        Dim cl As ClassificationBase = Nothing

        ' Missing keys leave the values as empty strings. An empty classification falls back to
        ' File, while an empty old or new name makes Apply return without changes.
        Configuration.TryGetValue("classification", pClass)
        Configuration.TryGetValue("object_name", pName)
        Configuration.TryGetValue("new_name", pNewName)
        If String.IsNullOrWhiteSpace(pClass) Then pClass = "File"
        If String.IsNullOrWhiteSpace(pClass) Then Return
        If String.IsNullOrWhiteSpace(pName) Then Return
        If String.IsNullOrWhiteSpace(pNewName) Then Return

        ' If the classification name resolves to Nothing, Apply ends here and no group is touched.
        cl = ClassificationResolver.ResolveClassification(pClass, modelView.Cube)
        If cl Is Nothing Then Return
        Dim gr As RowGroupBase

        For Each gr In modelView.Model.Groups.GetGroupsByClassification(cl, True)
            ' Matching ignores case under the current culture, so with object_name "level 1" a
            ' group named "Level 1" is renamed to new_name. Every matching group is renamed, and
            ' mHasValue is only ever set to True here, never cleared.
            If gr.Name.Equals(pName, StringComparison.CurrentCultureIgnoreCase) Then gr.Name = pNewName : mHasValue = True
        Next
    End Sub

    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule2.ModelChanged
        Get
            Return mHasValue
        End Get
    End Property

    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule2.ModelViewChanged
        Get
            Return mHasValue
        End Get
    End Property

    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' The configuration is created lazily on first access with one entry added, so Apply,
            ' which reads through this property, always gets a non-null configuration.
            If mConfiguration Is Nothing Then
                mConfiguration = New ModuleConfiguration
                mConfiguration.Add("{f3bc35c5-9dea-4278-ba6d-c88aa2e9437d}")
            End If
            Return mConfiguration
        End Get
    End Property

    Private mConfiguration As ModuleConfiguration

    Private mHasValue As Boolean
End Class
End Namespace

Namespace Classifications
Friend Class ClassificationResolver
    ''' <summary>
    ''' The input is upper-cased first, so "file" and "File" both reach the FILE case. Names outside
    ''' the keyword list are prefixed and searched for in the tree below the root classification,
    ''' and Nothing is returned when no node matches.
    ''' </summary>
    Friend Shared Function ResolveClassification(cllName As String, cube As Cube) As ClassificationBase
        Dim cll As ClassificationBase = Nothing
        Dim root As ClassificationBase
        Dim typeName As String
        cllName = cllName.ToUpper.Replace("BELRITRO.ORG", "")
        typeName = cllName.Replace("Belritro.org", "")
        Select Case typeName
            Case "FILE"
                cll = cube.Classifications.Item("%33")
            Case "GROUP"
                cll = cube.Classifications("%40,0,0,0")
            Case "OBJECT"
                cll = cube.Classifications("%44,0,0,0")
            Case "ELEMENT"
                cll = cube.Classifications("%10,0,0,0")
            Case "COMPONENT"
                cll = cube.Classifications("%20,0,0,0")
            Case "INTERIORSPACE"
                cll = cube.Classifications("%23,0,0,0")
            Case "HVAC"
                cll = cube.Classifications("%40,280,0,0")
            Case "GENERICMODELOBJECT"
                cll = cube.Classifications("%60,0,0,0")
            Case "PROJECTLOCATION"
                cll = cube.Classifications("%31,0,0,0")
            Case Else
                root = cube.Classifications("Belritro.org")
                If Not cllName.StartsWith("Belritro.org") Then
                    cllName = String.Concat("Belritro.org", cllName)
                End If
                FindClassification(root, cllName, cll)
        End Select

        Return cll
    End Function

    ''' <summary>
    ''' Runs a depth-first, pre-order search. A node matches when its Definition metadata equals
    ''' cllName, ignoring case. Nodes with no Definition, or one starting with three spaces, are not
    ''' matched, but their children are still searched. The first match is stored in result and
    ''' stops the search; with no match, result keeps the value passed in.
    ''' </summary>
    Private Shared Function FindClassification(cll As ClassificationBase, cllName As String, ByRef result As ClassificationBase) As Boolean
        Dim def As String = String.Empty
        If Not cll.Metadata.TryGetValue("Definition", def) Then
        ElseIf def.StartsWith("   ") Then
        ElseIf def.ToUpper = cllName.ToUpper Then
            result = cll
            Return True
        End If

        For Each i As SemanticClassification In cll.Children
            If FindClassification(i, cllName, result) Then Return True
        Next
        Return False
    End Function

End Class
End Namespace
