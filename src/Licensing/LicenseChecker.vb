Imports System.Runtime.CompilerServices

Namespace Licensing
    Friend Class LicenseChecker

        Private Sub New()
        End Sub

        Friend Shared Function IsLicenseDateValid(releaseDate As Date, moduleName As String, silent As Boolean) As Boolean
            Return True
        End Function

        <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
        Friend Shared Function CheckVersionCompatibility(requiredVersion As Belritro.Simplebim.Developer.Core.Version, moduleName As String, silent As Boolean) As Boolean
            Dim applicationVersion As New Belritro.Simplebim.Developer.Core.Version(My.Application.Info.Version)
            If requiredVersion > applicationVersion Then
                ' When silent is True, the failure is returned without showing a message box.
                If Not silent Then
                    MsgBox(String.Format("", moduleName, applicationVersion.ToString(), requiredVersion.ToString()), MsgBoxStyle.Exclamation, String.Format("", Belritro.Simplebim.Developer.Core.Application.Name))
                End If
                Return False
            End If
            Return True
        End Function

    End Class
End Namespace
