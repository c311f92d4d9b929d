Imports eTimeTrackLiteLibrary
Partial Class DepartmentEntries_ViewMobileLocationInMaps
    Inherits System.Web.UI.Page

End Class
