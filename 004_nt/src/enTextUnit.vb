' Names text units; none is 0, so an unset value means no unit.
Option Explicit

Enum enTextUnit
    none
    character
    word
    sentence
    line
    paragraph
    page
    whole_text
    block
End Enum
