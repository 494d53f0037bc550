Imports Xunit

''' <summary>
''' Opens the portal and checks that its menu links to every main page, that the meeting-room page
''' links to the building and room lists, and that About and Maintenance render with the master
''' page's title and system name.
''' </summary>
Public Class PortalTests
    <Fact>
    Public Sub PortalAndItsPagesRenderThroughTheMasterPage()
        Dim site As New Site
        Dim index = site.Open("/Home/Index")
        For Each link In {"/Home/ReservationRoom", "/Home/ReservationConfirm", "/Home/EditMeetingRoom", "/User/UserManager",
                          "/Account/LogOn", "/Account/LogOff", "/Account/PasswordChange", "/Home/About"}
            Assert.Contains("href=""" & link & """", index)
        Next
        Assert.Contains("href=""/Home/ListBuilding""", site.Open("/Home/EditMeetingRoom"))
        Assert.Contains("href=""/Home/ListRoom""", site.Open("/Home/EditMeetingRoom"))
        For Each page In {"/Home/About", "/Home/Maintenance"}
            Dim html = site.Open(page)
            Assert.Contains("<title>", html)
            Assert.Contains("会議室予約システム", html)
        Next
    End Sub
End Class
