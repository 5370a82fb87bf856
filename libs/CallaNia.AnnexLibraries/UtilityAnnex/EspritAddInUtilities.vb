Imports System.IO

Namespace UtilityAnnex

    Public NotInheritable Class EspritAddInUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Gives the add-in's folder under the user's Technology data folder, and whether it is
        ''' there.
        ''' </summary>
        Public Shared Function HasUserTechnologySubFolder(ByVal subFolder As String, ByRef folder As String) As Boolean
            folder = Path.Combine(Esprit.Application.DataFolder, "Technology", subFolder)
            Return Directory.Exists(folder)
        End Function

    End Class

End Namespace
