Namespace EspritAnnex

    Public NotInheritable Class OutputWindowUtilities

        Private Sub New()
        End Sub

        ''' <summary>Writes a line to the host's output window, headed by its trace level.</summary>
        Public Shared Sub WriteTrace(ByVal espritApplication As Esprit.Application, ByVal level As TraceLevel, ByVal message As String)
            espritApplication.OutputWindow.Text(level.ToString() & ": " & message)
        End Sub

    End Class

End Namespace
