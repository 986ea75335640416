Imports Belritro.Simplebim.Editor.Desktop.Common
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj

Namespace Simplebim.Prototypes
Public Class AddonPrototypes
    Implements IDesktopAddonModule

    ''' <summary>
    ''' A new Guid is parsed from the same string on each read, so the value never changes.
    ''' </summary>
    Public ReadOnly Property Guid As Guid Implements IModule.Guid
        Get
            Return New Guid("5017A103-FA4D-4D7D-9A13-2731F63C733B")
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IModule.Name
        Get
            Return "Prototypes"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IModule.Description
        Get
            Return "Module for development and deployment of ongoing prototypes"
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements IModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
        Get
            Dim flag As Boolean = False
            ' flag is False, so neither check runs silently and the user may be warned. The date
            ' check runs first; if it fails, the version check is skipped.
            If LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, flag) = False Then
                Return False
            End If
            ' Enabled only when the application version is at least ReleaseInfo.GetVersion().
            If LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, flag) = False Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Guids of the modules this add-on depends on. A new list is built on every read and returned
    ''' read-only, so callers cannot change it.
    ''' </summary>
    Public ReadOnly Property Modules As ReadOnlyCollection(Of Guid) Implements IModule.Modules
        Get
            Dim result As New List(Of Guid)
            result.Add(New Guid("932241D6-6F69-4ACD-8C77-B85C00130446"))
            result.Add(New Guid("60C17FB6-00FC-4D8A-BF96-1B3156EC0E99"))
            result.Add(New Guid("A01DCA0E-19D1-42DA-8BE0-8692E94FE6D8"))
            result.Add(New Guid("D6689259-8F56-4E3B-85BC-3EF19D9DEDE9"))
            result.Add(New Guid("F55DBB1C-84A1-4A8F-BD12-F7C171ED242F"))
            result.Add(New Guid("5CEECAC6-F1C8-4ed3-9FA9-56D01608C90A"))
            result.Add(New Guid("EA9C9FA8-8B97-4AAD-91D0-3CD20509F83E"))
            result.Add(New Guid("785A753A-770A-4409-830F-63CC7FC13222"))
            result.Add(New Guid("280FD853-B0CC-4FA4-AD2E-102EEC944D05"))
            result.Add(New Guid("49E519EA-9628-483A-9EC6-28CFF4EE262F"))
            result.Add(New Guid("62CD081A-2E2D-4A5F-9914-4FEA6E4BFD56"))
            Return result.AsReadOnly
        End Get
    End Property

    Public Sub ApplicationStartup() Implements IModule.ApplicationStartup

    End Sub

    Public Sub ApplicationClose() Implements IModule.ApplicationClose

    End Sub

End Class
End Namespace
