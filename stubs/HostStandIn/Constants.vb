' Stand-in for the host: the constants the add-ins use.
Namespace EspritConstants

    Public Enum espGraphicObjectType
        espUnknown = 0
        espOperation = 1
    End Enum

    Public Enum espSimSolidType
        espSimSolidUnknown = 0
        espSimSolidSTLStockFixture = 1
    End Enum

    Public Enum espToolBarControl
        espToolBarButton = 0
        espToolBarSeparator = 1
    End Enum

    Public Enum espToolBarPosition
        espToolcbrPositionTop = 0
        espToolcbrPositionBottom = 1
        espToolcbrPositionLeft = 2
        espToolcbrPositionRight = 3
    End Enum

    Public Enum espMenuItemType
        espMenuCommand = 0
        espMenuSeparator = 1
        espMenuSubMenu = 2
    End Enum

End Namespace
