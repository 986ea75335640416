' Palette module that hosts a controlHVACSubSystemSelector and supplies its name, id, enabled
' state and configuration to the desktop host. SetPlayer must be called before UserControl is
' first read, because the control is created once with whatever player is stored at that moment.
' The control, configuration and instance id are created lazily. Unload makes the control clear
' its player and then drops the control, configuration and player, so the next access builds new
' ones.
Imports System.Drawing
Imports Simplebim.Prototypes


Namespace Simplebim.Prototypes

Public Class paletteHVACSubSystemSelector
    Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule
    Implements Belritro.Simplebim.Developer.Core.IWithModuleConfiguration

    Dim _UserControl As controlHVACSubSystemSelector
    ''' <summary>
    ''' Stays empty until InstanceGuid is first read.
    ''' </summary>
    Dim _instanceGuid As Guid

    Dim _configuration As Belritro.Simplebim.Developer.Core.ModuleConfiguration   ' module configuration
    Dim _modelPlayer As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer

    Public ReadOnly Property Guid As Guid Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Guid
        Get
            ' Returns the same fixed value on every call and identifies the module type, unlike
            ' InstanceGuid, which is per object.
            Return New Guid("4DEB00E7-04B2-4e5d-A5AD-82146D1A9735")
        End Get
    End Property

    Public ReadOnly Property InstanceGuid As Guid
        Get

            ' Generated on first read and kept for the object's lifetime; Unload does not reset
            ' it.
            If (_instanceGuid = Guid.Empty) Then
                _instanceGuid = Guid.NewGuid
            End If

            Return _instanceGuid
        End Get
    End Property

    Public ReadOnly Property Name As String Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Name
        Get
            Return "Simplebim - Select Components (Prototype)"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Description
        Get
            Return "Test your simplebim addin"
        End Get
    End Property

    Public Sub SetPlayer(ByVal modelPlayer As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer) Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.SetPlayer
        _modelPlayer = modelPlayer
    End Sub

    Public ReadOnly Property UserControl As UserControl Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.UserControl
        Get
            ' A later SetPlayer call does not reach a control that already exists.
            If _UserControl Is Nothing Then
                _UserControl = New controlHVACSubSystemSelector(_modelPlayer)
            End If
            Return _UserControl
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Enabled
        Get
            ' Both checks receive the module Name and the same flag. The release-date check runs
            ' first, and the first failure disables the module.
            Dim [optional] As Boolean = True
            If Not Licensing.LicenseChecker.IsLicenseDateValid(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetReleaseDate(), Name, [optional]) Then
                Return False
            End If
            If Not Licensing.LicenseChecker.CheckVersionCompatibility(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetVersion(), Name, [optional]) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Does nothing, since the control and configuration are created on first access instead.
    ''' </summary>
    Public Sub Load() Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Load

    End Sub

    Public Sub Unload() Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Unload
        If _UserControl IsNot Nothing Then
            ' The control releases its player before the module drops its own references.
            _UserControl.ClearPlayer()
        End If

        _UserControl = Nothing
        _configuration = Nothing
        _modelPlayer = Nothing
    End Sub

    Public ReadOnly Property Configuration As Belritro.Simplebim.Developer.Core.ModuleConfiguration Implements Belritro.Simplebim.Developer.Core.IWithModuleConfiguration.Configuration
        Get
            ' After Unload, a new empty configuration replaces the earlier one, so settings held
            ' in it do not carry over.
            If (_configuration Is Nothing) Then
                _configuration = New Belritro.Simplebim.Developer.Core.ModuleConfiguration
            End If

            Return _configuration
        End Get
    End Property

End Class

End Namespace
