Imports System.Text.RegularExpressions
Imports Xunit

Public Class RoomTests
    ''' <summary>Adds a room through NewRoom, its confirmation and 保存.</summary>
    Public Shared Sub AddRoom(site As Site, name As String, buildingId As String, startTime As String, endTime As String, comment As String)
        ' The 保存 post sends only the button, so the room entered by the 確認 post has to carry over
        ' inside the same Site's cookie session. Both posts must therefore run in this order on
        ' one Site. Times go in as four digits, such as "0900", and the list shows them as 09:00.
        site.Open("/Home/NewRoom")
        Assert.Contains("会議室の新規登録確認", site.Post("/Home/NewRoom", "room", name, "comment", comment, "building", buildingId,
                                                  "start_time", startTime, "end_time", endTime, "disabled", "false", "button", "確認"))
        Assert.Contains("会議室の登録が完了しました", site.Post("/Home/NewRoomConfirm", "button", "保存"))
    End Sub

    Public Shared Function RoomId(site As Site, buildingId As String, name As String) As String
        Dim list = site.Post("/Home/ListRoom", "building", buildingId, "button", "検索")
        ' This finds the edit link whose text is exactly the given name and returns the number in
        ' its path. A name with no such link gives an unsuccessful match and an empty id, not an
        ' exception.
        Return Regex.Match(list, "/Home/EditRoom/(\d+)"">" & name & "<").Groups(1).Value
    End Function

    ''' <summary>Two buildings, their ids first and second.</summary>
    Public Shared Function TwoBuildings(site As Site) As String()
        ' Unique adds the current ticks mod 100000000, so each run gets building names that
        ' earlier runs have not left in the database.
        Dim first = Site.Unique("東館"), second = Site.Unique("西館")
        BuildingTests.AddBuilding(site, first)
        BuildingTests.AddBuilding(site, second)
        ' The ids are looked up by name only after both buildings exist.
        Return {BuildingTests.BuildingId(site, first), BuildingTests.BuildingId(site, second)}
    End Function

    <Fact>
    Public Sub AddedRoomsAreListedUnderTheirBuildingOnly()
        Dim site As New Site
        Dim buildings = TwoBuildings(site)
        AddRoom(site, "会議室A", buildings(0), "0900", "1800", "プロジェクター有")
        AddRoom(site, "会議室B", buildings(0), "0900", "1800", "十名")
        Dim list = site.Post("/Home/ListRoom", "building", buildings(0), "button", "検索")
        ' Each row must be the name link, then the comment cell, then the hours. "0900" and "1800"
        ' come out as 09:00-18:00, and \s* allows whitespace between the cells.
        Assert.Matches(">会議室A</a></td>\s*<td>プロジェクター有</td>\s*<td>09:00-18:00</td>", list)
        Assert.Matches(">会議室B</a></td>\s*<td>十名</td>\s*<td>09:00-18:00</td>", list)
        ' The list filters by building, so a room added under the first building must not show
        ' under the second.
        Assert.DoesNotContain("会議室A", site.Post("/Home/ListRoom", "building", buildings(1), "button", "検索"))
    End Sub

    <Fact>
    Public Sub EditingChangesNameHoursAndBuilding()
        Dim site As New Site
        Dim buildings = TwoBuildings(site)
        AddRoom(site, "小会議室", buildings(0), "0900", "1800", "")
        AddRoom(site, "応接室", buildings(0), "0900", "1800", "")
        ' The id is read before the edit, because the edit moves the room to the other building's
        ' list.
        Dim id = RoomId(site, buildings(0), "小会議室")
        Assert.Contains("value=""小会議室""", site.Open("/Home/EditRoom/" & id))
        Dim confirm = site.Post("/Home/EditRoom/" & id, "room", "大会議室", "comment", "二十名", "building", buildings(1),
                                "start_time", "0800", "end_time", "2000", "disabled", "false", "button", "確認")
        Assert.Contains("value=""応接室""", site.Open("/Home/EditRoom/" & RoomId(site, buildings(0), "応接室")))
        Assert.Contains("08:00-20:00", confirm)
        ' The building name carries a numeric suffix from Unique, so only its prefix is matched.
        Assert.Contains("西館", confirm)
        Assert.Contains("会議室の更新が完了しました", site.Post("/Home/EditRoomConfirm", "button", "保存"))
        ' The closing quote stops a longer id that starts with the same digits from matching, for
        ' example 123 when id is 12.
        Assert.DoesNotContain("EditRoom/" & id & """", site.Post("/Home/ListRoom", "building", buildings(0), "button", "検索"))
        Assert.Matches("EditRoom/" & id & """>大会議室</a></td>\s*<td>二十名</td>\s*<td>08:00-20:00</td>",
                       site.Post("/Home/ListRoom", "building", buildings(1), "button", "検索"))
    End Sub

    <Fact>
    Public Sub AnEmptyNameAndHoursThatDoNotRunForwardAreRefused()
        Dim site As New Site
        Dim buildings = TwoBuildings(site)
        ' One post with an empty name and equal start and end times (1800-1800) must raise both
        ' errors. So the end time has to come strictly after the start.
        site.Open("/Home/NewRoom")
        Dim html = site.Post("/Home/NewRoom", "room", "", "comment", "", "building", buildings(0),
                             "start_time", "1800", "end_time", "1800", "disabled", "false", "button", "確認")
        Assert.Contains("会議室名は必須です", html)
        Assert.Contains("予約可能時間帯の指定が不正です", html)
        ' With a valid name, a reversed range (1800 to 0900) still fails on the hours alone.
        Assert.Contains("予約可能時間帯の指定が不正です", site.Post("/Home/NewRoom", "room", "会議室C", "comment", "", "building", buildings(0),
                             "start_time", "1800", "end_time", "0900", "disabled", "false", "button", "確認"))
    End Sub
End Class
