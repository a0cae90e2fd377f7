''' <summary>
''' The software update window of the main menu. Exception_Msg_Exit is the message of the exception
''' that ends the program for an update; Loader.RunPronto ends quietly on it.
''' </summary>
Public Class Updates
    Inherits Form

    Public Shared ReadOnly Exception_Msg_Exit As String = "Notetaker exits for a software update"

End Class
