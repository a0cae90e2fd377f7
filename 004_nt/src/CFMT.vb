Option Explicit On
Option Strict On

<FlagsAttribute()> _
Enum CFMT

    None = 0

    'Bit 0 to bit 3: used also in CFM and SCF flags.
    BOLD = &H1
    ITALIC = &H2
    UNDERLINE = &H4
    STRIKEOUT = &H8
    ''' <summary>
    ''' EFFECTS combines the four low bits into &amp;HF.
    ''' </summary>
    EFFECTS = BOLD Or ITALIC Or UNDERLINE Or STRIKEOUT

    'Bit 8 and bit 9 assigned exclusively to CFM.
    SIZE = &H100
    OFFSET = &H200

    'Bit 10 assigned exclusively to CFM.
    FONT = &H400

End Enum
