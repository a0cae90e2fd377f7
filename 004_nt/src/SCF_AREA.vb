''' <summary>
''' Flag values 1, 2 and 4 combine bitwise; SCF_DEFAULT means no flag is set.
''' </summary>
<Flags> _
Enum SCF_AREA
    SCF_DEFAULT = 0
    SCF_SELECTION = 1
    SCF_WORD = 2
    SCF_ALL = 4
End Enum
