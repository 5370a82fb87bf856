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

End Namespace
