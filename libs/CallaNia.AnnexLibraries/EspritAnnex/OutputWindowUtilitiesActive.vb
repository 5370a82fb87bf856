Namespace EspritAnnex

    ''' <summary>Writes to the output window of the application the add-ins are connected to.</summary>
    Public NotInheritable Class OutputWindowUtilitiesActive

        Friend Shared ActiveApplication As Esprit.Application

        Private Sub New()
        End Sub

        Public Shared Sub WriteLine(ByVal line As String)
            ActiveApplication.OutputWindow.Text(line)
        End Sub

        Public Shared Sub WriteBlankLine()
            WriteLine(String.Empty)
        End Sub

    End Class

End Namespace
