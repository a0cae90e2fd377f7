''' <summary>
''' Holds the assembly version constant for other code to read.
''' </summary>
Module common

	Public Const AssemblyVersion As String = "1.4.1.3"

End Module
