' Maps device inputs to bits of one 64-bit Long so a whole key state can be tested with masks:
' braille keys sit in the low 16 bits, a second dot set in bits 16 to 22, the joystick in bits 24
' to 28, and the CR_ keys from bit 32 up.
Option Explicit On
Option Strict On

Enum NT_keys As Long
    None = 0
    fingers = &HFF&

    braille = &H3FF&
    dot1 = &H10&
    dot2 = &H20&
    dot3 = &H40&
    dot4 = &H1&
    dot5 = &H2&
    dot6 = &H4&
    dot7 = &H80&
    dot8 = &H8&
    ''' <summary>
    ''' Equals dot1 to dot6 OR'd together: hex 10+20+40+1+2+4 gives 77.
    ''' </summary>
    dots1to6 = &H77&
    LR = &H300&
    L = &H200&
    R = &H100&
    FNa = &H400&
    FNb = &H800&
    FNc = &H1000&
    FNd = &H2000&
    FN = &H3C00&

    Rec = &H4000&
    Phantom = &H8000&

    D1 = &H100000
    D2 = &H200000
    D3 = &H400000
    D4 = &H10000
    D5 = &H20000
    D6 = &H40000

    D_all = &H770000
    AllBraille = D_all Or &H3FF

    joy_push = &H10000000
    joy_left = &H8000000
    joy_right = &H4000000
    joy_up = &H2000000
    joy_down = &H1000000
    joy_all = &H1F000000

    CR_0 = &H100000000
    CR_1 = &H200000000
    CR_2 = &H400000000
    CR_3 = &H800000000
    CR_4 = &H1000000000
    CR_5 = &H2000000000
    CR_6 = &H4000000000
    CR_7 = &H8000000000
    CR_8 = &H10000000000
    CR_9 = &H20000000000
    CR_10 = &H40000000000
    CR_11 = &H80000000000
    CR_12 = &H100000000000
    CR_13 = &H200000000000
    CR_14 = &H400000000000
    CR_15 = &H800000000000
    CR_16 = &H1000000000000
    CR_17 = &H2000000000000
    CR_18 = &H4000000000000
    CR_19 = &H8000000000000
    CR_20 = &H10000000000000
    CR_21 = &H20000000000000
    CR_22 = &H40000000000000
    CR_23 = &H80000000000000
    CR_24 = &H100000000000000
    CR_25 = &H200000000000000
    CR_26 = &H400000000000000
    CR_27 = &H800000000000000
    CR_28 = &H1000000000000000
    CR_Extended = &H2000000000000000
    ''' <summary>
    ''' Covers bits 32 to 49, which are CR_0 through CR_17.
    ''' </summary>
    CR_Pronto = &H3FFFF00000000

    ''' <summary>
    ''' Covers bits 32 to 61, so it includes CR_Extended; CR_max has the same value as CR_Extended.
    ''' </summary>
    CR_all = &H3FFFFFFF00000000

    CR_max = &H2000000000000000

End Enum
