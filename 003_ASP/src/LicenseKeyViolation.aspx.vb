Imports eTimeTrackLiteLibrary
''' <summary>
''' Declares no members or handlers and only inherits Page behavior.
''' </summary>
Public Class LicenseKeyViolation
    Inherits System.Web.UI.Page

End Class
