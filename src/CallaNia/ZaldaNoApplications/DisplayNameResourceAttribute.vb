' Ties the library's display-name attribute to this assembly's resources, so display-name IDs
' resolve here.
Imports System.Resources

Namespace ZaldaNoApplications
Friend NotInheritable Class DisplayNameResourceAttribute
    Inherits AnnexLibraries.EspritFieldMarshals.DisplayNameResourceAttribute

    Public Sub New(displayNameResourceId As String, Optional prefixWithTab As Boolean = False)
        MyBase.New(displayNameResourceId, prefixWithTab)
    End Sub

    Public Overrides ReadOnly Property ResourceManager As ResourceManager
        Get
            ' This project's resource manager, rather than the library's.
            Return My.Resources.ResourceManager
        End Get
    End Property
End Class
End Namespace
