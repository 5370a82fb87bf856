Imports System.IO

Namespace EspritAnnex

    Public NotInheritable Class MachineSetupUtilities

        Private Sub New()
        End Sub

        ''' <summary>The folder of the host's machine setups: Technology in its data folder.</summary>
        Public Shared Function GetMachineSetupsFolder(ByVal espritApplication As Esprit.Application) As String
            Return Path.Combine(Esprit.Application.DataFolder, "Technology")
        End Function

    End Class

End Namespace
