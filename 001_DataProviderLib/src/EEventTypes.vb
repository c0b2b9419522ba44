''' <summary>
''' Members number implicitly from 0, so inserting or reordering one renumbers every later
''' member. The first fifteen, up to None, are the C3D/Nexus kinds; a default EEventTypes is
''' LeftCustom, not None. The calculator's kinds follow None.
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
End Enum
