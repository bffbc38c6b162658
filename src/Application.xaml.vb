''' <summary>
''' WPF application class; it declares no members of its own.
''' </summary>
Class Application
    Inherits System.Windows.Application

End Class
