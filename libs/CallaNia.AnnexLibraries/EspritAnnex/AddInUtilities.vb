Namespace EspritAnnex

    Public NotInheritable Class AddInUtilities

        Private Sub New()
        End Sub

        ''' <summary>Whether the owner's member (named for the reader, e.g. "Document.LatheMachineSetup") is there.</summary>
        Public Shared Function MemberExists(ByVal owner As Object, ByVal member As Object, ByVal memberName As String) As Boolean
            Return owner IsNot Nothing AndAlso member IsNot Nothing
        End Function

    End Class

End Namespace
