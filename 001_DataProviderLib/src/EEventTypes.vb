''' <summary>
''' Members number implicitly from 0 to 12, so inserting or reordering one renumbers every later
''' member. None is last, so a default EEventTypes is LeftCustom, not None.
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
End Enum
