' Stand-in of the host application's developer API (libraries): the DC helpers for identities,
' classifications and configuration defaults, and the IFC4 library's keys.

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    ''' <summary>
    ''' Settings kept in a module configuration; ResolveDefaults keeps the values stored so far as
    ''' the defaults.
    ''' </summary>
    Public MustInherit Class configBase

        Private ReadOnly _defaults As New ModuleConfiguration

        Protected ReadOnly Property Configuration As New ModuleConfiguration

        Protected Sub ResolveDefaults()
            For Each key In Configuration.Keys
                Dim value As String = Nothing
                If Configuration.TryGetValue(key, value) Then _defaults.Add(key, value)
            Next
        End Sub

        Protected Function TryGetDefaultValue(key As String, ByRef value As String) As Boolean
            Return _defaults.TryGetValue(key, value)
        End Function

    End Class

    Public NotInheritable Class Identities

        Private Sub New()
        End Sub

        Public Shared Function GetBelritroIdenitificationSource(cube As Cube) As IdentificationSource
            Return IdentificationSource.Application
        End Function

    End Class

    Public NotInheritable Class Classifications

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The cube's classification with the key; it is made when the cube has none.
        ''' </summary>
        Public Shared Function GetClassification(key As String, cube As Cube) As ClassificationBase
            Return If(cube.Classifications(key), cube.Classifications.Add(key, key))
        End Function

        Public Shared Function GetClassificationIdentity(key As String, model As Model) As ClassificationBase
            Return GetClassification(key, model.Cube)
        End Function

    End Class

End Namespace

Namespace Belritro.Simplebim.Developer.Core.Libraries.IFC4

    Public NotInheritable Class Classifications

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The key of the classification that tables of an IFC4 inheritance hierarchy carry.
        ''' </summary>
        Public Shared Function GetInheritanceHierarchyKey(hierarchy As String) As String
            Return "IFC4.InheritanceHierarchy." & hierarchy
        End Function

    End Class

    Public NotInheritable Class Identities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The identities of IFC4 attributes are keyed "IFC4." and the attribute name.
        ''' </summary>
        Public Shared Function TryGetIFC4Key(attributeName As String, ByRef key As String) As Boolean
            If String.IsNullOrWhiteSpace(attributeName) Then Return False
            key = "IFC4." & attributeName.Trim()
            Return True
        End Function

    End Class

End Namespace
