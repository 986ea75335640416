Namespace Resources2
    ''' <summary>
    ''' The build's hidden string table. Its data is not part of this source, so no string can be
    ''' read from it.
    ''' </summary>
    Friend Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(index As Integer) As String
            Throw New NotSupportedException(String.Format("The string table is not part of this source (string {0}).", index))
        End Function

    End Class
End Namespace
