''' <summary>The window of the main menu that lists the messages.</summary>
Friend Class MessageList
    Inherits Form
End Class
