''' <summary>
''' Key codes that RegisterHKeys registers as hot keys; windows serves as modifier.
''' </summary>
Public Enum KeysHardware

    leftBtn = 37
    rightBtn = 39
    upBtn = 38
    downBtn = 40
    enterBtn = 13
    hwBtn1 = 193
    hwBtn2 = 194
    hwBtn3 = 195
    hwBtn4 = 196
    windows = 8
    none = 0
End Enum
