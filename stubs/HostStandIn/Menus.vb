' Stand-in for the host: its menus.
Namespace EspritMenus

    Public Class Menus
    End Class

End Namespace
