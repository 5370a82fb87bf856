''' <summary>The culture of this library's texts, which follows the add-in that uses it.</summary>
Public NotInheritable Class ResourcesManager

    Private Sub New()
    End Sub

    Public Shared Sub SetCulture(ByVal culture As Globalization.CultureInfo)
        My.Resources.Culture = culture
    End Sub

End Class
