''' <summary>
''' Enumerates event kinds: custom, foot strike, foot off and general for left, right and both
''' sides, plus first and last valid frame.
''' </summary>
Friend Enum EnumEvents
    Custom
    LeftFootStrike
    LeftFootOff
    LeftGeneral
    RightFootStrike
    RightFootOff
    RightGeneral
    GeneralFootStrike
    GeneralFootOff
    GeneralGeneral
    FirstValidFrame
    LastValidFrame
End Enum
