Namespace EspritAnnex

    Public NotInheritable Class ToolUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' tool is Nothing when Item throws ArgumentException or returns Nothing; any other
        ''' exception reaches the caller.
        ''' </summary>
        Public Shared Function ToolExists(ByVal document As Esprit.Document, ByVal toolId As String, ByRef tool As EspritTechnology.Tool) As Boolean
            Try
                tool = document.Tools.Item(toolId)
            Catch ex As ArgumentException
                tool = Nothing
            End Try
            Return tool IsNot Nothing
        End Function

        ''' <summary>Turning, grooving and threading tools cut while the part spins.</summary>
        Public Shared Function IsTurningTool(ByVal tool As EspritTechnology.Tool) As Boolean
            ' Every other tool type gives False. tool must not be Nothing.
            Select Case tool.ToolType
                Case EspritConstants.espToolType.espTurningTool, EspritConstants.espToolType.espGroovingTool, EspritConstants.espToolType.espThreadingTool
                    Return True
            End Select
            Return False
        End Function

    End Class

End Namespace
