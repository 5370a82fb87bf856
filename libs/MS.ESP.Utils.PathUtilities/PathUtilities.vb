''' <summary>Folders of the host.</summary>
Public NotInheritable Class PathUtilities

    Private Sub New()
    End Sub

    ''' <summary>A folder of the host's data folder, such as "Technology" or "Post".</summary>
    Public Shared Function GetDataFolder(ByVal name As String) As String
        Return IO.Path.Combine(Esprit.Application.DataFolder, name)
    End Function

End Class
