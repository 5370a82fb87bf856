Namespace UtilityAnnex

    Public NotInheritable Class FormUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens the form at its saved location when that lies on a screen; otherwise, for example
        ''' after a screen was removed, in the middle of the screen.
        ''' </summary>
        Public Shared Sub ValidateScreenLocation(ByVal form As Form, ByVal location As Point)
            If Screen.AllScreens.Any(Function(s) s.WorkingArea.Contains(location)) Then
                form.StartPosition = FormStartPosition.Manual
                form.Location = location
            Else
                form.StartPosition = FormStartPosition.CenterScreen
            End If
        End Sub

    End Class

End Namespace
