Namespace K6fmHw0YnOjqeTfPtj
    Friend Class ReleaseInfo

        Private Sub New()
        End Sub

        Friend Shared Function GetReleaseDate() As Date
            Return New Date(2017, 6, 30)
        End Function

        ''' <summary>
        ''' Minimum application version required; CheckVersionCompatibility fails for any older
        ''' version.
        ''' </summary>
        Friend Shared Function GetVersion() As Belritro.Simplebim.Developer.Core.Version
            Return New Belritro.Simplebim.Developer.Core.Version(8, 0, 3, 0)
        End Function

    End Class
End Namespace
