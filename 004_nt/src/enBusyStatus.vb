' Three busy states; free is 0 and so the default value.
Option Explicit
Option Strict

Enum enBusyStatus
    free
    pending
    busy
End Enum
