Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Newtonsoft.Json
Imports System.Net
Imports System.Web.Script.Serialization
Imports System.Xml

Partial Class testgoogleapi
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Calls the Google Geocoding XML endpoint for the coordinates. It then reads the long and
    ''' short names of the country and administrative_area_level_1 address components from the first
    ''' result into local variables.
    ''' </summary>
    Public Sub GetAddressFromLatLon(Latitude As Decimal, Longitude As Decimal)
        Dim result As String = Nothing

        Dim wc As New WebClient()

        ' The Decimal values become text using the server's current culture, so the decimal
        ' separator in latlng depends on that culture.
        Dim rawURL As String = "https://maps.googleapis.com/maps/api/geocode/xml?latlng=" & Latitude & "," & Longitude & "&sensor=false"
        Dim postData As String = ""
        wc.Headers.Add("content-type", "application/x-www-form-urlencoded")
        ' UploadString with an empty body sends a POST, and the whole XML response comes back as a
        ' string.
        result = wc.UploadString(rawURL, postData)
        Dim xDoc As New XmlDocument()
        ' With no resolver, the parser does not fetch external DTDs or entities referenced by the
        ' response.
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml(result)

        Dim shortname As String = String.Empty
        Dim longname As String = String.Empty

        Dim shortnameAdminLevel1 As String = String.Empty
        Dim longnameAdminLevel1 As String = String.Empty

        ' Only direct children of the root element named "result" are examined.
        For Each item As XmlNode In xDoc.DocumentElement.ChildNodes
            If item.Name = "result" Then
                For Each subItems As XmlNode In item
                    If subItems.Name = "address_component" Then
                        For Each subNode As XmlNode In subItems
                            If subNode.Name = "type" Then
                                ' A matching type node triggers a rescan of its whole component
                                ' for name nodes. A later matching component overwrites earlier
                                ' values.
                                If subNode.InnerText = "country" Then
                                    For Each addComp As XmlNode In subItems
                                        If addComp.Name = "long_name" Then
                                            longname = addComp.InnerText
                                        ElseIf addComp.Name = "short_name" Then
                                            shortname = addComp.InnerText
                                        End If
                                    Next
                                End If
                                If subNode.InnerText = "administrative_area_level_1" Then
                                    For Each addComp As XmlNode In subItems
                                        If addComp.Name = "long_name" Then
                                            longnameAdminLevel1 = addComp.InnerText
                                        ElseIf addComp.Name = "short_name" Then
                                            shortnameAdminLevel1 = addComp.InnerText
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                Next
                ' Leaving here means only the first result element is ever read.
                Exit For
            End If

        Next

    End Sub


    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The string arguments are converted to Decimal when the call binds, which also goes
        ' through culture-dependent parsing.
        GetAddressFromLatLon("12.912900", "77.586770")
    End Sub

End Class
