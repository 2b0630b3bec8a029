Imports System.Windows
''' <summary>
''' WPF application class; adds no behavior of its own.
''' </summary>
Class Application

    Inherits System.Windows.Application

End Class
