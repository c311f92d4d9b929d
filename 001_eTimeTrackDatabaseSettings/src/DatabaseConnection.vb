''' <summary>
''' The dialog's name for the library's DatabaseConnection: one store of the database settings.
''' </summary>
Public Class DatabaseConnection
    Inherits eTimeTrackLiteLibrary.DatabaseConnection
End Class
