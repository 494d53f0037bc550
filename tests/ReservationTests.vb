Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit makes a fresh instance for each test, so the constructor sets up buildings and three rooms
''' before every test through the RoomTests helpers. Reservations fall on one fixed day and go
''' through the ReservationRoom form, its confirmation and save; the tests then read either the
''' status grid of half-hour slots, through Grid, or a room's reservation list at EditReservation.
''' Reserve always posts the first building, so only rooms A and B are booked, and room C serves
''' only to test the switch of building.
''' </summary>
Public Class ReservationTests
    ''' <summary>
    ''' The same day appears as d=20270115 in the reservation list URLs.
    ''' </summary>
    Private Const Day As String = "2027/01/15"
    Private ReadOnly Site As New Site
    Private ReadOnly Buildings As String()
    Private ReadOnly RoomA, RoomB As String

    ''' <summary>Two buildings; rooms A (09:00-18:00) and B (08:00-20:00) in the first, C (10:00-16:00) in the second.</summary>
    Public Sub New()
        Buildings = RoomTests.TwoBuildings(Site)
        RoomTests.AddRoom(Site, "会議室A", Buildings(0), "0900", "1800", "窓側")
        RoomTests.AddRoom(Site, "会議室B", Buildings(0), "0800", "2000", "")
        RoomTests.AddRoom(Site, "会議室C", Buildings(1), "1000", "1600", "別館")
        RoomA = RoomTests.RoomId(Site, Buildings(0), "会議室A")
        RoomB = RoomTests.RoomId(Site, Buildings(0), "会議室B")
    End Sub

    Private Function Reserve(room As String, person As String, start As String, [end] As String, Optional day As String = Day,
                             Optional browser As Site = Nothing) As String
        ' Given another Site, the form is posted from that browser instead, so two browsers can
        ' each hold a pending reservation at once.
        Return If(browser, Site).Post("/Home/ReservationRoom", "building", Buildings(0), "room", room, "person", person,
                         "reserve_date", day, "reserve_time_start", start, "reserve_time_end", [end], "button", "確認")
    End Function

    Private Sub ReserveAndSave(room As String, person As String, start As String, [end] As String)
        Assert.Contains("会議室予約確認", Reserve(room, person, start, [end]))
        Assert.Contains("会議室の予約が完了しました", Site.Post("/Home/ReservationRoomConfirm", "button", "保存"))
    End Sub

    ''' <summary>The marked half-hour slots of each room in the status grid of the first building.</summary>
    Private Function Grid(Optional day As String = Day) As Dictionary(Of String, String)
        Dim html = Site.Post("/Home/ReservationConfirm", "building", Buildings(0), "reserve_date", day, "button", "表示")
        Dim rows As New Dictionary(Of String, String)
        For Each row As Match In Regex.Matches(html, "<tr>\s*<td>(?:<a [^>]*>)?(会議室\w)(.*?)</tr>", RegexOptions.Singleline)
            ' Each row maps its room name to the times of its marked slots, joined by commas, e.g.
            ' "1000,1030"; a room with no marks maps to an empty string.
            rows(row.Groups(1).Value) = String.Join(",", Regex.Matches(row.Groups(2).Value, "slot-(\d{4})"">■").Select(Function(m) m.Groups(1).Value))
        Next
        Return rows
    End Function

    <Fact>
    Public Sub ChoosingAnotherBuildingRefreshesTheRoomsAndHours()
        ' hdPostBack set to building posts the form as a change of building rather than a confirm,
        ' with room A still selected from the first building.
        Dim html = Site.Post("/Home/ReservationRoom", "building", Buildings(1), "room", RoomA, "hdPostBack", "building", "person", "", "reserve_date", "")
        Assert.Contains(">会議室C</option>", html)
        Assert.DoesNotContain(">会議室A</option>", html)
        Assert.Contains("別館", html)
        ' Room C's hours 10:00-16:00 now bound the time options, so room A's 09:30 is gone.
        Assert.Contains("<option value=""1000"">10:00</option>", html)
        Assert.DoesNotContain(">09:30</option>", html)
        Assert.Contains("<option value=""1600"">16:00</option>", html)
        Dim empty = Site.Unique("空館")
        BuildingTests.AddBuilding(Site, empty)
        Dim emptyId = BuildingTests.BuildingId(Site, empty)
        Assert.Contains(">" & empty & "</option>", Site.Post("/Home/ReservationRoom", "building", emptyId, "room", RoomA, "hdPostBack", "building", "person", "", "reserve_date", ""))
        ' A building with no rooms gives no room or times to post, and confirming then reports the
        ' time as invalid.
        Assert.Contains("予約時間が無効です", Site.Post("/Home/ReservationRoom", "building", emptyId, "person", "山田", "reserve_date", Day, "button", "確認"))
    End Sub

    <Fact>
    Public Sub AReservationIsConfirmedSavedAndListed()
        Dim confirm = Reserve(RoomA, "山田太郎", "1000", "1100")
        Assert.Contains("会議室A", confirm)
        Assert.Contains("山田太郎", confirm)
        Assert.Contains("10:00-11:00", confirm)
        Assert.Contains("会議室の予約が完了しました", Site.Post("/Home/ReservationRoomConfirm", "button", "保存"))
        Dim list = Site.Open("/Home/EditReservation/" & RoomA & "?d=20270115")
        Assert.Matches("山田太郎</td>\s*<td>20270115</td>\s*<td>10:00-11:00", list)
    End Sub

    <Fact>
    Public Sub TheStatusGridMarksExactlyTheReservedSlots()
        ReserveAndSave(RoomA, "山田太郎", "1000", "1100")
        ReserveAndSave(RoomB, "佐藤花子", "1300", "1430")
        Dim rows = Grid()
        ' 10:00-11:00 marks 1000 and 1030 only, since the end time is not a slot; 13:00-14:30
        ' marks three slots, and the unpadded hyphen date finds the same day.
        Assert.Equal("1000,1030", rows("会議室A"))
        Assert.Equal("1300,1330,1400", rows("会議室B"))
        Assert.Equal("1000,1030", Grid("2027-1-15")("会議室A"))
    End Sub

    <Fact>
    Public Sub AnOverlappingReservationIsRefusedAndAnAdjoiningOneAccepted()
        Dim other As New Site
        ' The other browser confirms first and holds the slot only as pending, so saving the same
        ' slot here succeeds and the other's save is refused with its form refilled.
        Assert.Contains("会議室予約確認", Reserve(RoomA, "高橋次郎", "1000", "1100", browser:=other))
        ReserveAndSave(RoomA, "山田太郎", "1000", "1100")
        Dim form = other.Post("/Home/ReservationRoomConfirm", "button", "保存")
        Assert.Contains("指定の時間帯は予約済みです", form)
        Assert.Contains("action=""/Home/ReservationRoom""", form)
        Assert.Contains("value=""高橋次郎""", form)
        Assert.Contains("value=""" & Day & """", form)
        Assert.Contains("<option selected=""selected"" value=""1000"">10:00</option>", form)
        Assert.Single(Regex.Matches(Site.Open("/Home/EditReservation/" & RoomA & "?d=20270115"), "<td>10:00-11:00"))
        ' 10:30-11:30 and 09:00-10:30 both overlap the saved 10:00-11:00, and 2027/1/15 is taken
        ' as the same day as 2027/01/15.
        Assert.Contains("指定の時間帯は予約済みです", Reserve(RoomA, "鈴木一郎", "1030", "1130"))
        Assert.Contains("指定の時間帯は予約済みです", Reserve(RoomA, "鈴木一郎", "0900", "1030"))
        Assert.Contains("指定の時間帯は予約済みです", Reserve(RoomA, "鈴木一郎", "1030", "1130", "2027/1/15"))
        ' 11:00-12:00 only adjoins at 11:00, which is not counted as an overlap, so the grid shows
        ' four straight slots.
        ReserveAndSave(RoomA, "鈴木一郎", "1100", "1200")
        Assert.Equal("1000,1030,1100,1130", Grid()("会議室A"))
    End Sub

    <Fact>
    Public Sub CancellingAReservationTakesItOffTheGrid()
        ReserveAndSave(RoomA, "山田太郎", "1000", "1100")
        ReserveAndSave(RoomA, "田中", "1400", "1500")
        Dim list = Site.Open("/Home/EditReservation/" & RoomA & "?d=20270115")
        ' Picks the remove button of a row followed by another row, so of the two reservations it
        ' takes the one listed first; the grid then shows the 10:00 booking gone.
        Dim remove = Regex.Match(list, "name=""(remove\d+)"" value=""取消"" />\s*</td>\s*</tr>\s*<tr>").Groups(1).Value
        Assert.Contains("予約を取り消しました", Site.Post("/Home/EditReservation/" & RoomA & "?d=20270115", remove, "取消"))
        Assert.Equal("1400,1430", Grid()("会議室A"))
    End Sub

    <Fact>
    Public Sub AnEmptyPersonAnInvalidDateAndBackwardTimesAreRefused()
        Assert.Contains("予約者は必須項目です", Reserve(RoomA, " ", "1000", "1100"))
        Assert.Contains("予約日付が無効です", Reserve(RoomA, "山田", "1000", "1100", "2027/02/30"))
        ' An equal start and end is refused as well as one that runs backwards.
        Assert.Contains("予約時間が無効です", Reserve(RoomA, "山田", "1100", "1100"))
        Assert.Contains("予約時間が無効です", Reserve(RoomA, "山田", "1200", "1100"))
        Assert.Equal("/Home/ReservationRoom", Site.Path)
    End Sub
End Class
