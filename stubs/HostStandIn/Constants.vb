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
        espMill = 0
        espMillMulti = 1
        espTurning = 2
    End Enum

    Public Enum espMachiningMode
        espMilling = 0
        espMillMode = 0
        espTurning = 1
        espLatheMode = 1
        espMillTurnMode = 2
        espWireMode = 3
        espMillMoldMode = 4
    End Enum

    Public Enum espTechnologyCodeType
        espTechnologyText = 0
        espTechnologyInteger = 1
        espTechnologyDouble = 2
        espTechnologyEnumeration = 3
        espTechnologyBoolean = 4
        espTechnologyCheckBox = 5
    End Enum

    Public Enum espFeedUnit
        espFPM = 0
        espFPR = 1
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
        espRotaryAxis = 1
        espCAxis = 2
    End Enum

    Public Enum espBarfeedType
        espBarfeedType_Unsynced = 0
        espBarfeedType_Synced = 1
    End Enum

    Public Enum espToolPathItemType
        espRapid = 0
        espFeed = 1
        espRapidRelative = 2
        espFeedRelative = 3
        espDwellMs = 4
        espCancelItem = 5
    End Enum

    Public Enum espSpindleLocationType
        espBase = 0
        espStaticJaw = 1
        espJaw1 = 2
        espJaw2 = 3
        espJaw3 = 4
        espJaw4 = 5
        espJaw5 = 6
        espJaw6 = 7
        espJaw7 = 8
        espJaw8 = 9
        espJaw9 = 10
    End Enum

    Public Enum espToolType
        espTurningTool = 0
        espGroovingTool = 1
        espThreadingTool = 2
        espMillingTool = 3
        espDrillingTool = 4
    End Enum

    Public Enum espMenuItemType
        espMenuCommand = 0
        espMenuSeparator = 1
        espMenuSubMenu = 2
    End Enum

End Namespace
