''' <summary>
''' Members number implicitly from 0, so inserting or reordering one renumbers every later
''' member. The first fifteen, up to None, are the C3D/Nexus kinds; a default EEventTypes is
''' LeftCustom, not None. The calculator's kinds follow None, then other names of kinds above.
''' </summary>
Public Enum EEventTypes
    LeftCustom
    LeftFootStrike
    LeftFootOff
    LeftGeneral

    RightCustom
    RightFootStrike
    RightFootOff
    RightGeneral

    GeneralCustom
    GeneralFootStrike
    GeneralFootOff
    GeneralGeneral

    FirstValidFrame
    LastValidFrame

    None

    Custom
    Calculated
    Unknown
    Label
    BeginOfMovement
    BeginOfMovingAway
    BeginOfMovingClose
    EndOfMovement
    EndOfMovingAway
    EndOfMovingClose
    MaxDeviation
    MaxSpeed
    MovementTransition
    MovingAwayTransition
    MovingCloseTransition
    MinBetween
    MaxBetween
    Minimum
    Maximum
    Continuous
    First
    Last
    Previous
    Following

    FirstFrame = FirstValidFrame
    LastFrame = LastValidFrame
    LE_CUSTOM_EVENT = Custom
    LE_USER_CUSTOM = Custom
    LE_CALCULATED_MARKER_EVENT = Calculated
End Enum
