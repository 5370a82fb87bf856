Namespace EspritAnnex

    Public NotInheritable Class OperationUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Whether the operation's technology names the tool: in its n-th tool code (tool
        ''' description, spindle tool, right block tool), or in any of them for 0.
        ''' </summary>
        Public Shared Function OperationTechnologyUsesTool(ByVal operation As Esprit.Operation, ByVal toolId As String, ByVal toolCodeNumber As Integer) As Boolean
            Dim technology As EspritTechnology.Technology = CType(operation.Technology, EspritTechnology.Technology)
            Dim codes() As CLCodes.CL = {CLCodes.CL.TechToolDescription, CLCodes.CL.SpindleToolId, CLCodes.CL.RightBlockToolId}
            If toolCodeNumber > 0 Then codes = {codes(toolCodeNumber - 1)}
            Return codes.Any(Function(code) technology.HasClCode(code) AndAlso String.Equals(CStr(technology.Parameter(CStr(code)).Value), toolId, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

End Namespace
