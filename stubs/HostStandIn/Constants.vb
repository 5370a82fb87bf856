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

    Public Enum espMachiningType
        espMilling = 0
        espMillMulti = 1
        espTurning = 2
    End Enum

    Public Enum espMachiningMode
        espMilling = 0
        espTurning = 1
    End Enum

    Public Enum espRTCPCoordinateMode
        espFixed = 0
        espRotateWithPart = 1
    End Enum

    Public Enum espAxialFeedrateMode
        espAxialOnAllMovement = 0
        espAxialOnStraightMovement = 1
    End Enum

    Public Enum espRotaryRetractPosition
        espClearance = 0
        espToolChange = 1
    End Enum

    Public Enum espCAxisDirection
        espCW_Positive = 0
        espCCW_Positive = 1
    End Enum

    Public Enum espSpindleOrientation
        espSpindleLeftZPlus = 0
        espSpindleLeftZMinus = 1
        espSpindleRightZPlus = 2
        espSpindleRightZMinus = 3
    End Enum

    Public Enum espRadialValueMode
        espRadial = 0
        espDiametral = 1
        espDiametralReversed = 2
    End Enum

    Public Enum espMachineAxisType
        espLinearAxis = 0
        espRotationAxis = 1
    End Enum

    Public Enum espMenuItemType
        espMenuCommand = 0
        espMenuSeparator = 1
        espMenuSubMenu = 2
    End Enum

End Namespace
