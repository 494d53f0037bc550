Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.Mvc

''' <summary>
''' ホームコントローラー
''' </summary>
''' <remarks>
''' </remarks>
<HandleError()> _
Public Class HomeController
    Inherits System.Web.Mvc.Controller

    ''' <summary>
    ''' ポータル TOPページ
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function Index() As ActionResult
        ' Renders the portal top page with no model or ViewData; the MessageBox POST handler
        ' redirects back here once it has cleared its session keys.
        Return View()
    End Function

    ''' <summary>
    ''' 会議室予約ページ
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function ReservationRoom() As System.Web.Mvc.ActionResult

        ' Nothing on a first visit. The 確認 branch of the POST handler stores it before validating,
        ' so when that handler or the confirm page calls this method directly, the dropdowns and
        ' text inputs are refilled from it. TryCast yields Nothing for any other stored type
        ' instead of throwing.
        Dim reservation_data As ReservationData = TryCast(Session("ReservationData"), ReservationData)

        'ビル情報
        Dim building_list As New List(Of SelectListItem)
        ' Each action builds its own data context from the connection string; no context is kept
        ' between requests or shared by actions.
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        ' Deferred LINQ query over enabled buildings in SEQ_ID order. It is not run here: First
        ' below and the For Each loop each enumerate it, so it is sent to the database twice.
        Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                      .Where(Function(t) t.DISABLED = False) _
                      .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        ' The lowest enabled SEQ_ID becomes the default building. First throws
        ' InvalidOperationException when no enabled building exists, so the page cannot render
        ' with an empty building table.
        Dim building_first As Integer = table.Building.First.SEQ_ID

        For Each obj In table.Building
            ' SEQ_ID is assigned to the string Value through VB implicit conversion; the posted
            ' value therefore comes back as the numeric id in text form.
            building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
        Next
        Dim building As SelectList
        If reservation_data Is Nothing Then
            'ドロップダウンリスト
            building = New SelectList(building_list, "Value", "Text", building_first)
            ViewData("building") = building
        Else
            ' Overwriting building_first with the saved building makes the room query below list
            ' the rooms of the building the user chose, not the first building.
            building_first = reservation_data.Building
            'ドロップダウンリスト
            building = New SelectList(building_list, "Value", "Text", reservation_data.Building)
            ViewData("building") = building
        End If

        '部屋情報
        Dim room_list As New List(Of SelectListItem)
        ' Only enabled rooms of the selected building, in SEQ_ID order; this query drives both the
        ' room dropdown and the choice of room_first.
        Dim room_table = New RoomInfo With {
                          .Room = db.GetTable(Of Room) _
                                    .Where(Function(t) t.BUILDING_ID = building_first AndAlso t.DISABLED = False) _
                                    .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        Dim room_first As Room
        If reservation_data Is Nothing Then
            ' A new Room is used when the building has no enabled rooms, so COMMENT, START_TIME
            ' and END_TIME are read from an empty object instead of Nothing. If its time fields
            ' are Nothing, VB compares them as empty strings, no slot passes the range tests
            ' below, and both time lists stay empty.
            room_first = If(room_table.Room.FirstOrDefault, New Room)             '先頭の部屋を取り出す（部屋がない場合は空の部屋）
        Else
            ' The saved room is searched only among this building's enabled rooms; if it has since
            ' been disabled or moved, the empty Room fallback applies as above.
            room_first = If(room_table.Room.Where(Function(t) t.SEQ_ID = reservation_data.Room).FirstOrDefault, New Room)   '選択された部屋を取り出す
        End If

        For Each obj In room_table.Room
            room_list.Add(New SelectListItem With {.Text = obj.ROOM_NAME, .Value = obj.SEQ_ID})
        Next
        Dim room As SelectList
        If reservation_data Is Nothing Then
            ' No selected value is passed, so no room option is marked selected on a first visit.
            room = New SelectList(room_list, "Value", "Text")
        Else
            room = New SelectList(room_list, "Value", "Text", reservation_data.Room)
        End If
        ViewData("room") = room

        '部屋のコメント
        ViewData("comment") = Util.GetHtmlEncode(room_first.COMMENT)


        ''''''時間帯の設定
        '時間開始（30分単位）
        Dim time_start_list As New List(Of SelectListItem)
        '時間終了（30分単位）
        Dim time_end_list As New List(Of SelectListItem)

        '部屋レコードの時間帯
        Dim start_time As String = room_first.START_TIME
        Dim end_time As String = room_first.END_TIME

        '時間帯の設定
        For hh = 0 To 24                        '時間
            For mm = 0 To 59 Step 30            '分
                ' Slot keys use the fixed-width "HHmm" form. Because every key and every stored
                ' time has four zero-padded digits, plain string comparison orders them like clock
                ' times. The two loops give 50 keys, from "0000" to "2430".
                Dim start_at = String.Format("{0:00}{1:00}", hh, mm)
                Dim text = String.Format("{0:00}:{1:00}", hh, mm)           'ラベル表示用
                ' Start list: slots with START_TIME <= slot < END_TIME. For a room open "0900" to
                ' "1800", start choices run from 09:00 to 17:30, so a booking can never begin at
                ' closing time.
                If start_at >= start_time AndAlso start_at < end_time Then
                    time_start_list.Add(New SelectListItem With {.Text = text, .Value = start_at})
                End If
                ' End list: slots with START_TIME < slot <= END_TIME. For the same room, end
                ' choices run from 09:30 to 18:00, so a booking can never end at opening time.
                If start_at > start_time AndAlso start_at <= end_time Then
                    time_end_list.Add(New SelectListItem With {.Text = text, .Value = start_at})
                End If
            Next
        Next

        '時間開始
        Dim time_start As SelectList
        If reservation_data Is Nothing Then
            time_start = New SelectList(time_start_list, "Value", "Text")
        Else
            ' Reselects the saved start time; if that value is not among this room's slots, no
            ' option is marked selected.
            time_start = New SelectList(time_start_list, "Value", "Text", reservation_data.ReserveStartTime)
        End If
        ViewData("reserve_time_start") = time_start
        '時間終了
        Dim time_end As SelectList
        If reservation_data Is Nothing Then
            time_end = New SelectList(time_end_list, "Value", "Text")
        Else
            ' Same reselection for the end time, using the saved ReserveEndTime.
            time_end = New SelectList(time_end_list, "Value", "Text", reservation_data.ReserveEndTime)
        End If
        ViewData("reserve_time_end") = time_end

        '予約者と予約日付
        If reservation_data IsNot Nothing Then
            ' Person and date are refilled only when saved data exists; on a first visit these
            ' ViewData keys are never set.
            ViewData("person_value") = reservation_data.Person
            ViewData("reserve_date_value") = reservation_data.ReserveDate
        End If

        ' The view name is explicit because this method is also called directly from the POST
        ' handlers. A bare View() there would resolve the view from the route's action name, e.g.
        ' ReservationRoomConfirm, and show the wrong page.
        Return View("ReservationRoom")
    End Function

    ''' <summary>
    ''' 会議室予約ページ
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function ReservationRoom(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' One data context serves both branches: the 確認 validation and the dropdown postback
        ' rebuild.
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        ' Only the 確認 button runs validation and the conflict check; any other button value falls
        ' to the else branch, which treats the post as a dropdown-change postback.
        If collection("button") = "確認" Then
            ' Trim is applied to the collection entries themselves, so every later read sees
            ' trimmed values. A missing field would be Nothing, and calling Trim on it throws.
            collection("person") = collection("person").Trim()                      'トリム
            collection("reserve_date") = collection("reserve_date").Trim()          'トリム

            Dim reservation_data As New ReservationData '予約データ

            '予約データにコピー
            reservation_data.Building = collection("building")                               'ビル
            reservation_data.Room = collection("room")                                       '部屋
            reservation_data.Person = collection("person")                                   '予約者の名前
            reservation_data.ReserveDate = collection("reserve_date")                        '予約日付
            reservation_data.ReserveStartTime = collection("reserve_time_start")                 '予約時間開始
            reservation_data.ReserveEndTime = collection("reserve_time_end")                     '予約時間終了

            '入力データチェック


            If reservation_data.Person = "" Then
                ' Errors accumulate in ModelState and are all shown together; validation does not
                ' stop at the first failure.
                ModelState.AddModelError("", "予約者は必須項目です")
            End If
            ' Util.IncludeSpecialCharacter decides which characters count as 機種依存文字; an empty name
            ' fails the required check above, not this one.
            If Util.IncludeSpecialCharacter(reservation_data.Person) = True Then
                ModelState.AddModelError("", "予約者に機種依存文字は使えません")
            End If
            ' IsDate and CDate parse with the current culture. On success the date is normalised
            ' to "yyyy/MM/dd", so that Replace("/", "") later yields the eight-digit yyyyMMdd key
            ' that RESERVE_DATE is compared with.
            If IsDate(reservation_data.ReserveDate) = False Then
                ModelState.AddModelError("", "予約日付が無効です")
            Else
                reservation_data.ReserveDate = CDate(reservation_data.ReserveDate).ToString("yyyy/MM/dd")   '日付の書式をそろえる
            End If
            ' Plain string comparison of "HHmm" values. "1000" against "0930" is rejected, and
            ' equal times are rejected too, so every booking covers at least one 30-minute slot.
            ' Two empty values compare equal and are also rejected.
            If reservation_data.ReserveStartTime >= reservation_data.ReserveEndTime Then
                ModelState.AddModelError("", "予約時間が無効です")
            End If
            '予約データの保持
            Session("ReservationData") = reservation_data
            ' The session copy was written just before this check so that the direct call to
            ' ReservationRoom() re-renders the form with the entered values. Calling the method
            ' instead of redirecting keeps this request's ModelState, so the errors reach the
            ' view.
            If ModelState.IsValid = False Then
                Return ReservationRoom()
            End If

            '予約の存在チェック
            Dim table = New ReservationInfo With {
                              .Reservation = db.GetTable(Of Reservation) _
                                        .Where(Function(t) t.BUILDING_ID = reservation_data.Building AndAlso t.ROOM_ID = reservation_data.Room AndAlso t.RESERVE_DATE = reservation_data.ReserveDate.Replace("/", "")) _
                                           }
            Dim reserve_time_start As String
            Dim reserve_time_end As String
            Dim reserve_table As Hashtable

            ' Every existing reservation for the same building, room and yyyyMMdd date is checked
            ' separately against the requested range.
            For Each obj In table.Reservation
                reserve_time_start = obj.RESERVE_START_TIME
                reserve_time_end = obj.RESERVE_END_TIME
                ' reserve_table is rebuilt from scratch for each existing reservation, so flags
                ' from one booking never carry over to the next.
                reserve_table = New Hashtable

                '予約済みの時間帯にフラグを立てる
                Dim start_at As String
                For hh = 0 To 24
                    For mm = 0 To 59 Step 30            '分
                        start_at = String.Format("{0:00}{1:00}", hh, mm)
                        ' Flags the half-open range [RESERVE_START_TIME, RESERVE_END_TIME): the
                        ' end slot itself is not occupied.
                        If start_at >= reserve_time_start AndAlso start_at < reserve_time_end Then
                            reserve_table(start_at) = 1
                        Else
                            reserve_table(start_at) = 0
                        End If
                    Next
                Next

                '予約日付の時間帯にフラグを立てる
                Dim input_table As New Hashtable
                Dim start_time_string As String
                For hh = 0 To 24
                    For mm = 0 To 59 Step 30            '分
                        start_time_string = String.Format("{0:00}{1:00}", hh, mm)
                        ' The requested range is flagged with the same half-open rule. It does not
                        ' depend on obj but is rebuilt on every pass of the outer loop.
                        If start_time_string >= reservation_data.ReserveStartTime AndAlso start_time_string < reservation_data.ReserveEndTime Then
                            input_table(start_time_string) = 1
                        Else
                            input_table(start_time_string) = 0
                        End If
                    Next
                Next
                ' Both tables hold the same 50 keys, so each key lookup in input_table finds a 0
                ' or 1 flag.
                For Each key In reserve_table.Keys
                    ' A conflict is any slot flagged in both tables. An existing "1000"-"1100"
                    ' booking flags 1000 and 1030; a request for "1030"-"1200" flags 1030, 1100
                    ' and 1130, and the shared 1030 rejects it. A request for "1100"-"1200" shares
                    ' no slot, so back-to-back bookings are allowed.
                    If reserve_table(key) = 1 AndAlso input_table(key) = 1 Then
                        ModelState.AddModelError("", "指定の時間帯は予約済みです")
                        ' The first overlap found ends the check. The session still holds the
                        ' rejected data, so the re-rendered form shows it with the error.
                        Return ReservationRoom()
                    End If
                Next
            Next

            ' Redirect after POST: the confirm page reads everything it shows from the session
            ' copy stored above.
            Return RedirectToAction("ReservationRoomConfirm", "Home")

        Else
            'ビル情報
            Dim building_list As New List(Of SelectListItem)
            ' Dropdown-change postback: the form is rebuilt only from the posted values, and the
            ' session copy is neither read nor changed.
            Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                          .Where(Function(t) t.DISABLED = False) _
                          .OrderBy(Function(t) t.SEQ_ID) _
                                              }
            For Each obj In table.Building
                building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
            Next
            Dim building As SelectList
            ' Keeps the building the user just picked selected.
            building = New SelectList(building_list, "Value", "Text", collection("building"))
            ViewData("building") = building

            '部屋情報
            Dim room_list As New List(Of SelectListItem)
            ' CDbl of the posted building id throws if the field is missing or not numeric; the
            ' comparison is made against BUILDING_ID.
            Dim room_table = New RoomInfo With {.Room = db.GetTable(Of Room) _
                          .Where(Function(t) t.BUILDING_ID = CDbl(collection("building")) AndAlso t.DISABLED = False) _
                          .OrderBy(Function(t) t.SEQ_ID) _
                                                }
            Dim room_first As Room
            ' The hidden hdPostBack field, filled on the page, says which dropdown triggered the
            ' submit; any other value is handled as an unexpected post.
            If collection("hdPostBack") = "building" Then                                    'ビルを変更された場合
                ' After a building change the posted room id belongs to the old building, so the
                ' comment and time window come from the new building's first enabled room, or from
                ' an empty Room if it has none.
                room_first = If(room_table.Room.OrderBy(Function(t) t.SEQ_ID).FirstOrDefault, New Room)                 '部屋は先頭のレコードを使用（部屋がない場合は空の部屋）
            ElseIf collection("hdPostBack") = "room" Then                                 '部屋を変更された場合
                ' Looks the room up by id alone, without the building or DISABLED filters; First
                ' throws if no room has that id.
                room_first = db.GetTable(Of Room).Where(Function(t) t.SEQ_ID = CDbl(collection("room"))).First
            Else
                'Postbackイベント以外の場合は処理をしない
                Return RedirectToAction("Maintenance", "Home")
            End If
            For Each obj In room_table.Room
                room_list.Add(New SelectListItem With {.Text = obj.ROOM_NAME, .Value = obj.SEQ_ID})
            Next
            Dim room As SelectList
            ' The posted room id is marked selected only if it is among this building's rooms;
            ' after a building change it usually is not, and no room option is selected.
            room = New SelectList(room_list, "Value", "Text", collection("room"))
            ViewData("room") = room

            '部屋のコメント
            ViewData("comment") = Util.GetHtmlEncode(room_first.COMMENT)

            ''''''時間帯の設定
            '時間開始（30分単位）
            Dim time_start_list As New List(Of SelectListItem)
            '時間終了（30分単位）
            Dim time_end_list As New List(Of SelectListItem)

            '部屋レコードの時間帯
            Dim start_time As String = room_first.START_TIME
            Dim end_time As String = room_first.END_TIME

            '時間帯の設定
            For hh = 0 To 24                        '時間
                For mm = 0 To 59 Step 30            '分
                    Dim start_at = String.Format("{0:00}{1:00}", hh, mm)
                    Dim text = String.Format("{0:00}:{1:00}", hh, mm)           'ラベル表示用
                    If start_at >= start_time AndAlso start_at < end_time Then
                        time_start_list.Add(New SelectListItem With {.Text = text, .Value = start_at})
                    End If
                    If start_at > start_time AndAlso start_at <= end_time Then
                        time_end_list.Add(New SelectListItem With {.Text = text, .Value = start_at})
                    End If
                Next
            Next
            ' Start and end lists are built without a selected value, because the new room's
            ' window may not contain the earlier choices.
            Dim time_start = New SelectList(time_start_list, "Value", "Text")
            ViewData("reserve_time_start") = time_start

            Dim time_end = New SelectList(time_end_list, "Value", "Text")
            ViewData("reserve_time_end") = time_end
            ' A bare View() works here because this action's route name is ReservationRoom.
            Return View()
        End If

    End Function

    ''' <summary>
    ''' 会議室予約確認ページ
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function ReservationRoomConfirm() As System.Web.Mvc.ActionResult

        ' The session copy exists only after a validated 確認 post, so reaching this page any other
        ' way sends the user to Maintenance.
        Dim reservation_data As ReservationData = TryCast(Session("ReservationData"), ReservationData)
        If reservation_data Is Nothing Then
            '不正なアクセス（処理しない）
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)
        '会議室名（ビル）
        Dim building_name As String = (From t As Building In db.GetTable(Of Building) _
                      Where t.SEQ_ID = reservation_data.Building _
                     ).First.BUILDING_NAME
        ' Names are read fresh from the database by id. First throws if the building or room row
        ' has been removed since validation.
        ViewData("building") = building_name
        '会議室名（部屋）
        Dim room_name As String = (From t As Room In db.GetTable(Of Room) _
                      Where t.SEQ_ID = reservation_data.Room _
                     ).First.ROOM_NAME
        ViewData("room") = room_name

        '利用者（名前）
        ViewData("person") = reservation_data.Person
        '日付
        ViewData("reserve_date") = reservation_data.ReserveDate
        '時刻
        ViewData("reserve_time_start") = reservation_data.ReserveStartTime.Substring(0, 2) & ":" & reservation_data.ReserveStartTime.Substring(2, 2)
        ' Turns "HHmm" into "HH:mm", e.g. "0930" becomes "09:30". Substring requires at least four
        ' characters, which the validated dropdown values provide.
        ViewData("reserve_time_end") = reservation_data.ReserveEndTime.Substring(0, 2) & ":" & reservation_data.ReserveEndTime.Substring(2, 2)

        ' The view receives only ViewData strings; the reservation itself stays in the session
        ' until 保存 is pressed.
        Return View()
    End Function


    ''' <summary>
    ''' 会議室予約確認ページ
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function ReservationRoomConfirm(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' 保存 runs the final check and the insert; 戻る returns to the entry form; any other value
        ' goes to Maintenance.
        If collection("button") = "保存" Then
            ' The session is checked again because this POST can arrive without the GET confirm
            ' page, e.g. after the session has expired.
            Dim reservation_data As ReservationData = TryCast(Session("ReservationData"), ReservationData)
            If reservation_data Is Nothing Then
                '不正なアクセス（処理しない）
                Return RedirectToAction("Maintenance", "Home")
            End If

            Dim con As String = Util.GetConnectionString()
            ' A new context reads current data, so reservations saved after the confirm page was
            ' shown are included in the check below.
            Dim db As New MeetingRoomDBDataContext(con)

            'データの更新があった場合、予約されたか調査

            '予約の存在チェック
            Dim table = New ReservationInfo With {
                              .Reservation = db.GetTable(Of Reservation) _
                                        .Where(Function(t) t.BUILDING_ID = reservation_data.Building AndAlso t.ROOM_ID = reservation_data.Room AndAlso t.RESERVE_DATE = reservation_data.ReserveDate.Replace("/", "")) _
                                                 }
            Dim reserve_time_start As String
            Dim reserve_time_end As String
            Dim reserve_table As Hashtable

            ' Same slot-overlap test as the 確認 step, repeated at save time because another booking
            ' for the same room and date may have been stored while this user was on the confirm
            ' page.
            For Each obj In table.Reservation
                reserve_time_start = obj.RESERVE_START_TIME
                reserve_time_end = obj.RESERVE_END_TIME
                reserve_table = New Hashtable

                '予約済みの時間帯にフラグを立てる
                Dim start_at As String
                For hh = 0 To 24
                    For mm = 0 To 59 Step 30            '分
                        start_at = String.Format("{0:00}{1:00}", hh, mm)
                        If start_at >= reserve_time_start AndAlso start_at < reserve_time_end Then
                            reserve_table(start_at) = 1
                        Else
                            reserve_table(start_at) = 0
                        End If
                    Next
                Next

                '予約日付の時間帯にフラグを立てる
                Dim input_table As New Hashtable
                Dim start_time_string As String
                For hh = 0 To 24
                    For mm = 0 To 59 Step 30            '分
                        start_time_string = String.Format("{0:00}{1:00}", hh, mm)
                        If start_time_string >= reservation_data.ReserveStartTime AndAlso start_time_string < reservation_data.ReserveEndTime Then
                            input_table(start_time_string) = 1
                        Else
                            input_table(start_time_string) = 0
                        End If
                    Next
                Next
                ' Any slot flagged in both the stored booking and the request makes the save fail
                ' before anything is inserted.
                For Each key In reserve_table.Keys          '部屋の時間帯と入力された時間帯のクロスチェック
                    If reserve_table(key) = 1 AndAlso input_table(key) = 1 Then     '予約済みの時間帯と入力された時間帯
                        ModelState.AddModelError("", "指定の時間帯は予約済みです")

                        ' ReservationRoom() names its view explicitly, so this renders the entry
                        ' form, not the confirm view, with the session data and this request's
                        ' ModelState error.
                        Return ReservationRoom()
                    End If
                Next
            Next

            '予約の登録
            Try
                ' The date is stored without slashes in yyyyMMdd form and the times as "HHmm". Any
                ' exception sends the user to Maintenance and leaves the session copy in place.
                db.InsertReservation(reservation_data.Building, reservation_data.Room, reservation_data.Person, reservation_data.ReserveDate.Replace("/", ""), reservation_data.ReserveStartTime, reservation_data.ReserveEndTime)
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            'データの保持
            Session("ReservationData") = Nothing
            ' The reservation copy is cleared first, so a refresh or back navigation to the
            ' confirm page lands on Maintenance instead of offering a second save. Title and
            ' message are handed to MessageBox through the session.
            Session("MessageBoxTitle") = "会議室予約完了"
            Session("MessageBoxMessage") = "会議室の予約が完了しました"
            ' Redirect after POST, so reloading the result page does not post the insert again.
            Return RedirectToAction("MessageBox", "Home")

        ElseIf collection("button") = "戻る" Then
            '#######################
            '戻る
            '#######################
            '遷移元へ
            Return RedirectToAction("ReservationRoom", "Home")
        Else
            ' An unknown or missing button value is handled like any other unexpected post.
            Return RedirectToAction("Maintenance", "Home")
        End If
    End Function

    ''' <summary>
    ''' 予約状況画面
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function ReservationConfirm() As System.Web.Mvc.ActionResult
        'ビル情報
        Dim building_list As New List(Of SelectListItem)
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        ' This status page lists every building, disabled ones included, unlike the reservation
        ' and room pages, which filter on DISABLED.
        Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                      .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        ' First throws when the building table is empty; otherwise the lowest SEQ_ID is
        ' preselected.
        Dim building_first As Integer = table.Building.First.SEQ_ID

        For Each obj In table.Building
            building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
        Next
        Dim building As SelectList
        'ドロップダウンリスト
        building = New SelectList(building_list, "Value", "Text", building_first)
        ViewData("building") = building
        ' No model is passed: the result list is produced only by the POST handler.
        Return View()
    End Function

    ''' <summary>
    ''' 予約状況画面
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function ReservationConfirm(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        '予約日付をトリム
        collection("reserve_date") = collection("reserve_date").Trim()
        'また入力内容を再設定
        ViewData("reserve_date_value") = collection("reserve_date")

        'ビル情報
        Dim building_list As New List(Of SelectListItem)
        ' The trimmed date was already written back to the collection and echoed into ViewData, so
        ' every return path below re-shows the user's text.
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        ' All buildings again, matching the GET list, so the posted building id can be reselected.
        Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                      .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        Dim building_first As Integer = table.Building.First.SEQ_ID

        For Each obj In table.Building
            building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
        Next
        Dim building As SelectList
        'ドロップダウンリスト
        building = New SelectList(building_list, "Value", "Text", collection("building"))
        ' The posted building stays selected whether or not the date turns out to be valid.
        ViewData("building") = building

        '日付チェック
        If IsDate(collection("reserve_date")) = False Then
            ' An invalid date makes the early return below render the view with no result list.
            ModelState.AddModelError("", "日付の指定が無効です")
        End If

        '入力エラーある場合は処理を戻す
        If ModelState.IsValid = False Then Return View()

        ' Normalised to "yyyy/MM/dd"; with the slashes removed it matches the yyyyMMdd
        ' RESERVE_DATE values.
        collection("reserve_date") = CDate(collection("reserve_date")).ToString("yyyy/MM/dd")   '日付の書式をそろえる

        '選択されたビルの部屋一覧
        Dim room_table = (From t As Room In db.GetTable(Of Room) _
                      Where t.BUILDING_ID = CDbl(collection("building")) AndAlso t.DISABLED = False _
                      )
        'ビルの予約済み情報一覧
        Dim table_join_table = From t In db.GetTable(Of Reservation) _
                               Join t2 In db.GetTable(Of Building) On t.BUILDING_ID Equals t2.SEQ_ID _
                               Join t3 In db.GetTable(Of Room) On t.ROOM_ID Equals t3.SEQ_ID _
                               Where t.BUILDING_ID = CDbl(collection("building")) AndAlso _
                                     t.RESERVE_DATE = collection("reserve_date").Replace("/", "") AndAlso _
                                     t2.DISABLED = False AndAlso _
                                     t3.DISABLED = False

        ' One ReservedInfo per enabled room of the building, in the order the room query returns
        ' them; the ArrayList is the view's model.
        Dim result As New ArrayList     '結果
        ' Enumerating room_table runs its query. table_join_table stays a composable query, so the
        ' per-room Where below sends a separate query for each room.
        For Each obj In room_table
            Dim room_id As Integer = obj.SEQ_ID
            '部屋の予約済み情報一覧
            Dim reserving_table = table_join_table _
                                    .Where(Function(t) t.t.ROOM_ID = room_id)
            ' ReserveDate is stored without slashes, the same yyyyMMdd form that EditReservation
            ' compares directly with RESERVE_DATE.
            Dim info As New ReservedInfo With {
                .RoomID = room_id, .RoomName = obj.ROOM_NAME, .ReserveDate = collection("reserve_date").Replace("/", "")
            }


            ' A room with no bookings never enters this loop, so its ReservedState keeps whatever
            ' ReservedInfo held at construction.
            For Each obj2 In reserving_table
                Dim reserve_time_start = obj2.t.RESERVE_START_TIME
                Dim reserve_time_end = obj2.t.RESERVE_END_TIME

                '予約済みの時間帯にフラグを立てる
                Dim start_at As String
                For hh = 0 To 24
                    For mm = 0 To 59 Step 30            '分
                        start_at = String.Format("{0:00}{1:00}", hh, mm)
                        ' Slots are merged across all of the room's bookings: a slot becomes 1 if
                        ' any booking covers it.
                        If start_at >= reserve_time_start AndAlso start_at < reserve_time_end Then
                            info.ReservedState(start_at) = 1
                        Else
                            ' A slot outside this booking is set to 0 only if no earlier booking
                            ' has already marked it. With bookings "0900"-"1000" and
                            ' "1300"-"1400", slots 0900, 0930, 1300 and 1330 end at 1 and the rest
                            ' at 0.
                            If info.ReservedState(start_at) <> 1 Then info.ReservedState(start_at) = 0
                        End If
                    Next
                Next
            Next
            ' IsReserved is True if at least one slot holds 1, so the view can tell rooms with
            ' bookings from free ones.
            info.IsReserved = False
            For Each key As String In info.ReservedState.Keys
                If info.ReservedState(key) = 1 Then info.IsReserved = True
            Next
            result.Add(info)
        Next


        ' The model is the untyped ArrayList of ReservedInfo built above.
        Return View(result)
    End Function

    ''' <summary>
    ''' 予約編集（管理者向け）
    ''' </summary>
    ''' <param name="id">部屋のSEQ_ID</param>
    ''' <param name="d">選択された日付</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function EditReservation(ByVal id As String, ByVal d As String) As System.Web.Mvc.ActionResult
        ' id is a room SEQ_ID and d is a date in the slashless yyyyMMdd form that
        ' ReservationConfirm puts into ReservedInfo.
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        '部屋の予約済み情報一覧
        Dim table_join_table = From t In db.GetTable(Of Reservation) _
                               Join t2 In db.GetTable(Of Building) On t.BUILDING_ID Equals t2.SEQ_ID _
                               Join t3 In db.GetTable(Of Room) On t.ROOM_ID Equals t3.SEQ_ID _
                               Where t.ROOM_ID = CDbl(id) AndAlso _
                                     t.RESERVE_DATE = d _
                               Order By t.RESERVE_START_TIME

        ' Count runs its own COUNT query; the view enumerates the query again. When the room has
        ' no bookings that day, the user is sent to Maintenance instead of seeing an empty list.
        If table_join_table.Count = 0 Then
            Return RedirectToAction("Maintenance", "Home")          '予約がない場合はエラーページへ
        End If


        ' The model is the joined Reservation, Building and Room rows in start-time order; the
        ' view reads the reservation through the t member.
        Return View(table_join_table)
    End Function

    ''' <summary>
    ''' 予約編集（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function EditReservation(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' 戻る returns to the status page; any other button is treated as a delete request.
        If collection("button") = "戻る" Then
            '予約状況（管理者向け）に戻る
            Return RedirectToAction("ReservationConfirm", "Home")
        Else
            '選択されたレコードの削除
            Dim reserve_id As Integer
            ' The deletion target is taken from the name of the pressed submit button, which has
            ' the form "remove" followed by the reservation id.
            For Each key In collection.Keys
                If key.ToString.StartsWith("remove") = True Then
                    ' CInt throws if the text after "remove" is not numeric. If several keys
                    ' match, the last one wins; if none matches, reserve_id stays 0 and 0 is
                    ' passed on.
                    reserve_id = CInt(key.ToString.Replace("remove", ""))
                End If
            Next
            'DB削除
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)
            Try
                ' Any exception sends the user to Maintenance, and no result message is set.
                db.DeleteReservation(reserve_id)
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            ' Title and message are passed to MessageBox through the session, as the other
            ' completed operations do.
            Session("MessageBoxTitle") = "予約取消"
            Session("MessageBoxMessage") = "予約を取り消しました"
            Return RedirectToAction("MessageBox", "Home")
        End If
    End Function

    ''' <summary>
    ''' 会議室・会議室（管理者向け）ポータルページ
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function EditMeetingRoom() As System.Web.Mvc.ActionResult
        ' Plain admin menu page: no data is loaded and no model is passed.
        Return View()
    End Function

    ''' <summary>
    ''' ビル一覧（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function ListBuilding() As System.Web.Mvc.ActionResult
        ' Empty search form; the building list is produced only when the 検索 button is posted.
        Return View()
    End Function

    ''' <summary>
    ''' ビル一覧（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function ListBuilding(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult

        ' 検索 lists the buildings, 新規登録 starts the new-building flow, and any other value goes to
        ' Maintenance.
        If collection("button") = "検索" Then
            'ビル一覧を検索
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            ' Every building, disabled ones included, so an administrator can find and re-enable
            ' them.
            Dim table As IOrderedQueryable(Of Building) = db.GetTable(Of Building) _
                                        .OrderBy(Function(t) t.SEQ_ID)
            Return View(table)

        ElseIf collection("button") = "新規登録" Then
            '#####################################################
            '新規登録
            '#####################################################
            '新規登録ページに遷移
            Return RedirectToAction("NewBuilding", "Home")
        Else
            ' An unknown button value is handled as an unexpected post.
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' ビルの編集（管理者向け）
    ''' </summary>
    ''' <param name="id">ビルのSEQ_ID</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function EditBuilding(ByVal id As String) As System.Web.Mvc.ActionResult

        ' The id stays a string and is converted with CDbl in each comparison; a non-numeric id
        ' throws.
        Dim seq_id As String = id

        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        'ビル情報の取得
        Dim edit_building As EditBuilding = TryCast(Session("EditBuilding"), EditBuilding)
        ' The session copy is reused only when it belongs to this building. That is the case when
        ' the POST handler calls back after a validation error, so the entered values survive.
        ' Opening another building reloads from the database.
        If edit_building Is Nothing OrElse edit_building.SeqID <> CDbl(seq_id) Then
            'ビル情報の存在チェック
            Dim table = (From t As Building In db.GetTable(Of Building) _
                               Where CDbl(t.SEQ_ID) = CDbl(seq_id)).Count
            ' An unknown id leads to Maintenance before First below could throw.
            If table = 0 Then Return RedirectToAction("Maintenance", "Home")

            Dim table2 = (From t As Building In db.GetTable(Of Building) _
                           Where CDbl(t.SEQ_ID) = CDbl(seq_id) _
                            ).Select(Function(t) t)


            ' Loads the row to fill the form and the model from its current values.
            Dim build As Building = table2.First
            ViewData("seq_id") = seq_id          'SEQ_ID
            ViewData("building_value") = build.BUILDING_NAME     'ビル名

            '入力データを保持
            edit_building = New EditBuilding
            ' SeqID is set from the string id through implicit conversion.
            edit_building.SeqID = seq_id
            edit_building.BuildingName = build.BUILDING_NAME
            edit_building.Disabled = build.DISABLED
        Else
            ' Refilled from the session copy, which holds the values the user last entered, not
            ' the stored ones.
            ViewData("seq_id") = edit_building.SeqID          'SEQ_ID
            ViewData("building_value") = edit_building.BuildingName     'ビル名
        End If

        ' The session is not written on this GET path; it is written only by the 確認 branch of the
        ' POST handler.
        Return View(edit_building)

    End Function

    ''' <summary>
    ''' ビルの編集（管理者向け）
    ''' </summary>
    ''' <param name="id">ビルのSEQ_ID</param>
    <HttpPost()> _
    Function EditBuilding(ByVal id As String, ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        Dim seq_id As String = id

        ' 戻る drops the edit state, so a later visit starts from the database values again.
        If collection("button") = "戻る" Then
            Session("EditBuilding") = Nothing
            Return RedirectToAction("ListBuilding", "Home")
        ElseIf collection("button") = "確認" Then
            '更新データ
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            'ビル情報の存在チェック
            Dim table = (From t As Building In db.GetTable(Of Building) _
                                Where CDbl(t.SEQ_ID) = CDbl(seq_id))
            ' The building's existence is checked again at post time, since the row may have been
            ' removed while the form was open.
            Dim table_count = table.Count
            If table_count = 0 Then Return RedirectToAction("Maintenance", "Home")

            ' Trimmed before any check, so a name made only of spaces fails the required check.
            collection("building") = collection("building").Trim()
            Dim edit_building As New EditBuilding
            edit_building.SeqID = seq_id
            edit_building.BuildingName = collection("building")
            ' Takes the first value posted under "disabled" and converts it implicitly to
            ' Disabled's type.
            edit_building.Disabled = Request.Form.GetValues("disabled")(0)

            If edit_building.BuildingName = "" Then             'ビル名必須
                ModelState.AddModelError("", "ビル名は必須です")
            End If
            ' A name of exactly 40 characters is accepted and one of 41 is rejected.
            If edit_building.BuildingName.Length > 40 Then            'ビル名の文字数を40文字以内にする
                ModelState.AddModelError("", "ビル名は４０文字以内で入力してください")
            End If
            If Util.IncludeSpecialCharacter(edit_building.BuildingName) = True Then '機種依存文字をチェック
                ModelState.AddModelError("", "ビル名に機種依存文字は使えません")
            End If


            ' Stored before the validity check, so the re-rendered form shows what was entered.
            ' The stored SeqID equals seq_id, which makes the GET method reuse this copy.
            Session("EditBuilding") = edit_building
            '入力エラーがある場合
            If ModelState.IsValid = False Then
                ' A direct call keeps this request's ModelState errors; the view name still
                ' resolves to EditBuilding from the route.
                Return EditBuilding(seq_id)
            End If

            ' Redirect after POST; the confirm page reads only the session copy.
            Return RedirectToAction("EditBuildingConfirm", "Home")

        Else
            '#####################################################
            '不正なアクセス
            '#####################################################
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' ビルの編集（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function EditBuildingConfirm() As System.Web.Mvc.ActionResult

        ' Without the session copy there is nothing to confirm, so direct access goes to
        ' Maintenance.
        Dim edit_building As EditBuilding = TryCast(Session("EditBuilding"), EditBuilding)
        If edit_building Is Nothing Then
            '不正なアクセス
            Return RedirectToAction("Maintenance", "Home")
        End If
        ViewData("seq_id") = edit_building.SeqID.ToString
        ' The name is HTML-encoded for display; Disabled is passed as stored.
        ViewData("building") = Util.GetHtmlEncode(edit_building.BuildingName)
        ViewData("disabled") = edit_building.Disabled
        Return View()
    End Function


    ''' <summary>
    ''' ビルの編集（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function EditBuildingConfirm(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' The session copy is required before the button is examined, so every path needs a
        ' validated edit.
        Dim edit_building As EditBuilding = TryCast(Session("EditBuilding"), EditBuilding)
        If edit_building Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        If collection("button") = "戻る" Then
            Dim seq_id As String = edit_building.SeqID
            ' The SeqID is appended to the action name so the redirect goes back to this
            ' building's edit page. There the session copy, whose SeqID matches, refills the form.
            Return RedirectToAction("EditBuilding/" & seq_id, "Home")
        ElseIf collection("button") = "保存" Then

            '更新データ
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            'update実行
            Try
                ' Update and SubmitChanges share one Try; any exception leads to Maintenance with
                ' the session copy intact.
                db.UpdateBuilding(edit_building.SeqID, edit_building.BuildingName, edit_building.Disabled)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            'データの保持
            Session("EditBuilding") = Nothing
            ' The edit state was cleared just above, so going back to the confirm page after
            ' saving lands on Maintenance.
            Session("MessageBoxTitle") = "ビルの更新"
            Session("MessageBoxMessage") = "ビルの更新が終了しました"
            Return RedirectToAction("MessageBox", "Home")

        Else
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 新規ビルの登録（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function NewBuilding() As System.Web.Mvc.ActionResult
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        ' On a first visit there is no session copy; after a failed 確認 post the copy holds the
        ' rejected input.
        Dim new_building As NewBuilding = TryCast(Session("NewBuilding"), NewBuilding)
        If new_building Is Nothing Then
            new_building = New NewBuilding
            ' Starts with an empty name and False for Disabled, so the form opens blank and the
            ' flag unset.
            new_building.BuildingName = ""           '参照渡しのため
            new_building.Disabled = False           '参照渡しのため
        End If
        ' The name text box is filled from ViewData, so rejected input reappears after validation
        ' errors.
        ViewData("building_value") = new_building.BuildingName     'ビル名

        ' The model carries Disabled for the form.
        Return View(new_building)
    End Function

    ''' <summary>
    ''' 新規ビルの登録（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function NewBuilding(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult

        ' 戻る discards the draft so the next new-building visit starts blank.
        If collection("button") = "戻る" Then
            Session("NewBuilding") = Nothing
            Return RedirectToAction("ListBuilding", "Home")
        ElseIf collection("button") = "確認" Then

            ' Trimmed in place; a missing field would throw here.
            collection("building") = collection("building").Trim()
            Dim new_building As New NewBuilding
            new_building.BuildingName = collection("building")
            ' Takes the first value posted under "disabled", as in the edit flow.
            new_building.Disabled = Request.Form.GetValues("disabled")(0)

            If new_building.BuildingName = "" Then             'ビル名必須
                ModelState.AddModelError("", "ビル名は必須です")
            End If
            ' Same 40-character limit as in the edit flow.
            If new_building.BuildingName.Length > 40 Then            'ビル名の文字数を40文字以内にする
                ModelState.AddModelError("", "ビル名は４０文字以内で入力してください")
            End If
            If Util.IncludeSpecialCharacter(new_building.BuildingName) = True Then '機種依存文字をチェック
                ModelState.AddModelError("", "ビル名に機種依存文字は使えません")
            End If

            ' The draft is kept whether or not it is valid, so NewBuilding() can refill the form
            ' and the confirm page can read it.
            Session("NewBuilding") = new_building

            If ModelState.IsValid = False Then
                ' A direct call keeps ModelState, so the errors are shown with the refilled form.
                Return NewBuilding()
            End If

            ' Redirect after POST to the confirm page, which reads the draft from the session.
            Return RedirectToAction("NewBuildingConfirm", "Home")

        Else
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 新規ビル登録確認（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function NewBuildingConfirm() As System.Web.Mvc.ActionResult
        ' The draft exists only after a validated 確認 post; otherwise the page goes to Maintenance.
        Dim new_building As NewBuilding = TryCast(Session("NewBuilding"), NewBuilding)

        If new_building Is Nothing Then
            '不正なアクセス
            Return RedirectToAction("Maintenance", "Home")
        End If
        ' Only the name is encoded; Disabled is passed as is.
        ViewData("building") = Util.GetHtmlEncode(new_building.BuildingName)
        ViewData("disabled") = new_building.Disabled

        Return View()
    End Function

    ''' <summary>
    ''' 新規ビル登録確認（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function NewBuildingConfirm(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' 戻る keeps the draft, so the entry form comes back filled.
        If collection("button") = "戻る" Then
            Return RedirectToAction("NewBuilding", "Home")
        ElseIf collection("button") = "保存" Then
            '新規ビル登録

            'データチェック
            Dim new_building As NewBuilding = TryCast(Session("NewBuilding"), NewBuilding)
            ' Checked at save time as well, since the session may have expired or already been
            ' cleared by an earlier save.
            If new_building Is Nothing Then
                '不正なアクセス
                Return RedirectToAction("Maintenance", "Home")
            End If

            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            'insert実行
            Try
                ' Insert and SubmitChanges share one Try; on failure the draft stays in the
                ' session and the user goes to Maintenance.
                db.InsertBuilding(new_building.BuildingName, new_building.Disabled)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try


            'データの保持
            Session("NewBuilding") = Nothing
            ' The draft was just cleared, so a second 保存 post finds no session copy and goes to
            ' Maintenance instead of inserting a duplicate.
            Session("MessageBoxTitle") = "ビルの登録"
            Session("MessageBoxMessage") = "ビルの登録が終了しました"

            Return RedirectToAction("MessageBox", "Home")
        Else
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 会議室一覧（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function ListRoom() As System.Web.Mvc.ActionResult

        'ビル情報
        Dim building_list As New List(Of SelectListItem)
        ' Opens the room search page with its building dropdown only; no rooms are loaded until a
        ' 検索 post.
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                      .Where(Function(t) t.DISABLED = False) _
                      .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        ' The lowest enabled building is preselected; First throws when no enabled building
        ' exists.
        Dim building_first As Integer = table.Building.First.SEQ_ID

        For Each obj In table.Building
            building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
        Next
        Dim building As SelectList
        'ドロップダウンリスト
        building = New SelectList(building_list, "Value", "Text", building_first)
        ViewData("building") = building
        ' No model is passed on the GET; the room list appears only after 検索.
        Return View()

    End Function

    ''' <summary>
    ''' 会議室一覧（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function ListRoom(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult

        ' 検索 lists rooms, 新規登録 opens the new-room flow, and other values go to Maintenance.
        If collection("button") = "検索" Then

            '会議室一覧を検索
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            ' All rooms of the posted building, disabled ones included; CDbl throws if the
            ' building field is missing or not numeric.
            Dim table = db.GetTable(Of Room) _
                                        .Where(Function(t) t.BUILDING_ID = CDbl(collection("building"))) _
                                        .OrderBy(Function(t) t.SEQ_ID)

            '会議室一覧を表示
            Dim building_list As New List(Of SelectListItem)
            ' The dropdown is rebuilt from enabled buildings so the page can be searched again.
            Dim buil_table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                          .Where(Function(t) t.DISABLED = False) _
                          .OrderBy(Function(t) t.SEQ_ID) _
                                                }
            Dim building_first As Integer = buil_table.Building.First.SEQ_ID

            For Each obj In buil_table.Building
                building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
            Next
            Dim building As SelectList
            ' The searched building stays selected.
            building = New SelectList(building_list, "Value", "Text", collection("building"))
            ViewData("building") = building

            ' The model is the ordered room query; it runs when the view enumerates it.
            Return View(table)

        ElseIf collection("button") = "新規登録" Then
            '新規会議室登録
            Return RedirectToAction("NewRoom", "Home")
        Else
            ' An unknown button value is handled as an unexpected post.
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 会議室の編集（管理者向け）
    ''' </summary>
    ''' <param name="id">会議室のSEQ_ID</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function EditRoom(ByVal id As String) As System.Web.Mvc.ActionResult

        Dim seq_id As String = id

        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)
        Dim edit_room As EditRoom = TryCast(Session("EditRoom"), EditRoom)
        ' Same rule as the building edit: the session copy is reused only for the same room id,
        ' which keeps entered values after a failed 確認 post.
        If edit_room Is Nothing OrElse edit_room.SeqID <> CDbl(seq_id) Then
            '会議室情報の存在チェック
            Dim room_table As IQueryable(Of Room) = (From t As Room In db.GetTable(Of Room) _
                               Where CDbl(t.SEQ_ID) = CDbl(seq_id))
            ' An unknown room id leads to Maintenance before First could throw.
            If room_table.Count = 0 Then Return RedirectToAction("Maintenance", "Home")

            Dim table2 = (From t As Room In db.GetTable(Of Room) _
                           Where CDbl(t.SEQ_ID) = CDbl(seq_id) _
                            ).Select(Function(t) t)

            Dim room As Room = table2.First

            '入力データを保持
            edit_room = New EditRoom
            ' Copies the stored row, including its building and time window, into the edit model.
            edit_room.SeqID = seq_id
            edit_room.RoomName = room.ROOM_NAME
            edit_room.Comment = room.COMMENT
            edit_room.BuildingID = room.BUILDING_ID
            edit_room.StartTime = room.START_TIME
            edit_room.EndTime = room.END_TIME
            edit_room.Disabled = room.DISABLED
        End If

        'ビル情報
        Dim building_list As New List(Of SelectListItem)
        ' Only enabled buildings are offered. If the room's current building is disabled, its id
        ' matches no option and nothing is selected.
        Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                      .Where(Function(t) t.DISABLED = False) _
                      .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        Dim building_first As Integer = table.Building.First.SEQ_ID

        For Each obj In table.Building
            building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
        Next
        Dim building As SelectList
        'ドロップダウンリスト
        building = New SelectList(building_list, "Value", "Text", edit_room.BuildingID)
        ViewData("building") = building

        '時間設定
        Dim start_time_list As New List(Of SelectListItem)  '時間開始（30分単位）
        Dim end_time_list As New List(Of SelectListItem)    '時間終了（30分単位）
        '時間帯の設定
        For hh = 0 To 24                        '時間
            ' Unlike the reservation pages, these lists offer every slot of the day, so the
            ' administrator can set any opening window.
            For mm = 0 To 59 Step 30            '分
                Dim start_at = String.Format("{0:00}{1:00}", hh, mm)
                Dim text = String.Format("{0:00}:{1:00}", hh, mm)           'ラベル表示用
                start_time_list.Add(New SelectListItem With {.Text = text, .Value = start_at})
                end_time_list.Add(New SelectListItem With {.Text = text, .Value = start_at})

                If hh = 24 AndAlso mm = 0 Then
                    ' Raising mm past 59 ends the inner loop after 24:00 is added, so "2430" never
                    ' appears. Because hh 24 is the last outer pass, both lists end with 49
                    ' entries, "0000" through "2400".
                    mm = 100       '24:00で終了するため
                End If

            Next
        Next
        ' Preselects the room's opening time; the end list below is preselected with its closing
        ' time.
        Dim time_start = New SelectList(start_time_list, "Value", "Text", edit_room.StartTime)
        ViewData("start_time") = time_start

        Dim time_end = New SelectList(end_time_list, "Value", "Text", edit_room.EndTime)
        ViewData("end_time") = time_end


        ' SeqID, name and comment go to ViewData for the form fields.
        ViewData("seq_id") = edit_room.SeqID          'SEQ_ID
        ViewData("room_value") = edit_room.RoomName     '会議室名
        ViewData("comment_value") = edit_room.Comment     'コメント

        ' The model also carries the other fields, e.g. Disabled, to the view.
        Return View(edit_room)
    End Function

    ''' <summary>
    ''' 会議室の編集（管理者向け）
    ''' </summary>
    ''' <param name="id">会議室のSEQ_ID</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function EditRoom(ByVal id As String, ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        Dim seq_id As String = id

        ' 戻る drops the edit state and returns to the room list.
        If collection("button") = "戻る" Then
            Session("EditRoom") = Nothing
            Return RedirectToAction("ListRoom", "Home")
        ElseIf collection("button") = "確認" Then
            '更新データ
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            '会議室情報の存在チェック
            Dim table = From t In db.GetTable(Of Room) _
                        Join t2 In db.GetTable(Of Building) On t.BUILDING_ID Equals t2.SEQ_ID _
                        Where CDbl(t.SEQ_ID) = CDbl(seq_id)
            ' The join also requires the room's building row to exist; a room whose building is
            ' missing counts as zero and goes to Maintenance.
            Dim table_count = table.Count
            If table_count = 0 Then Return RedirectToAction("Maintenance", "Home")

            ' Name and comment are trimmed in place; either field missing would throw.
            collection("room") = collection("room").Trim()
            collection("comment") = collection("comment").Trim()


            Dim edit_room As New EditRoom
            edit_room.SeqID = seq_id
            edit_room.RoomName = collection("room")
            edit_room.Comment = collection("comment")
            ' CInt of the posted building id throws if the field is missing or not numeric.
            edit_room.BuildingID = CInt(collection("building"))
            ' The building name is looked up now so the confirm page can show it without a query.
            ' First throws if no building has that id.
            edit_room.BuildingName = db.GetTable(Of Building).First(Function(b) b.SEQ_ID = edit_room.BuildingID).BUILDING_NAME
            edit_room.StartTime = collection("start_time")
            edit_room.EndTime = collection("end_time")
            ' Takes the first value posted under "disabled", as in the building flows.
            edit_room.Disabled = Request.Form.GetValues("disabled")(0)

            If edit_room.RoomName = "" Then             'ルーム名必須
                ModelState.AddModelError("", "会議室名は必須です")
            End If
            If edit_room.RoomName.Length > 40 Then            'ルーム名の文字数を40文字以内にする
                ModelState.AddModelError("", "会議室名は４０文字以内で入力してください")
            End If
            If Util.IncludeSpecialCharacter(edit_room.RoomName) = True Then '機種依存文字をチェック
                ModelState.AddModelError("", "会議室名に機種依存文字は使えません")
            End If
            ' Comments of up to 256 characters are accepted.
            If edit_room.Comment.Length > 256 Then            'コメントは256文字以内
                ModelState.AddModelError("", "コメントは256文字以内で入力してください")
            End If
            If Util.IncludeSpecialCharacter(edit_room.Comment) = True Then '機種依存文字をチェック
                ModelState.AddModelError("", "コメントに機種依存文字は使えません")
            End If

            ' The opening time must be strictly before the closing time: "1800" to "0900" is
            ' rejected, as is any equal pair.
            If edit_room.StartTime >= edit_room.EndTime Then
                ModelState.AddModelError("", "予約可能時間帯の指定が不正です")
            End If

            ' Stored before the validity check so EditRoom(seq_id) finds a copy with the matching
            ' SeqID and shows the entered values.
            Session("EditRoom") = edit_room
            If ModelState.IsValid = False Then
                ' A direct call keeps the ModelState errors for the re-rendered form.
                Return EditRoom(seq_id)
            End If

            ' Redirect after POST to the confirm page, which reads only the session copy.
            Return RedirectToAction("EditRoomConfirm", "Home")

        Else
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 会議室の編集（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function EditRoomConfirm() As System.Web.Mvc.ActionResult
        ' Without a validated edit in the session the confirm page is not shown.
        Dim edit_room As EditRoom = TryCast(Session("EditRoom"), EditRoom)
        If edit_room Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ViewData("seq_id") = edit_room.SeqID.ToString
        ' Name, comment and building name are HTML-encoded for display.
        ViewData("room") = Util.GetHtmlEncode(edit_room.RoomName)
        ViewData("comment") = Util.GetHtmlEncode(edit_room.Comment)
        ViewData("building") = Util.GetHtmlEncode(edit_room.BuildingName)
        ' "HHmm" becomes "HH:mm", e.g. "2400" becomes "24:00".
        ViewData("start_time") = edit_room.StartTime.Substring(0, 2) & ":" & edit_room.StartTime.Substring(2, 2)
        ViewData("end_time") = edit_room.EndTime.Substring(0, 2) & ":" & edit_room.EndTime.Substring(2, 2)
        ViewData("disabled") = edit_room.Disabled

        Return View()
    End Function

    ''' <summary>
    ''' 会議室の編集（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function EditRoomConfirm(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' The session copy is checked before the button, as in the building confirm handler.
        Dim edit_room As EditRoom = TryCast(Session("EditRoom"), EditRoom)
        If edit_room Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        If collection("button") = "戻る" Then
            Dim seq_id As String = edit_room.SeqID
            ' Appends the SeqID so the redirect returns to this room's edit page, where the
            ' session copy refills the form.
            Return RedirectToAction("EditRoom/" & seq_id, "Home")
        ElseIf collection("button") = "保存" Then
            '更新データ
            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)
            Try
                ' The update and SubmitChanges share one Try; any exception leads to Maintenance
                ' and leaves the edit state in place.
                db.UpdateRoom(edit_room.SeqID, edit_room.RoomName, edit_room.Comment, edit_room.BuildingID, edit_room.StartTime, edit_room.EndTime, edit_room.Disabled)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try


            'データの保持
            Session("EditRoom") = Nothing
            ' The edit state was just cleared, so repeating the 保存 post goes to Maintenance
            ' instead of saving again.
            Session("MessageBoxTitle") = "会議室の更新"
            Session("MessageBoxMessage") = "会議室の更新が完了しました"
            Return RedirectToAction("MessageBox", "Home")
        Else
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 新規会議室の登録（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function NewRoom() As System.Web.Mvc.ActionResult

        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)

        ' Nothing on a first visit; after a failed 確認 post it holds the rejected draft.
        Dim new_room As NewRoom = TryCast(Session("NewRoom"), NewRoom)

        'ビル情報
        Dim building_list As New List(Of SelectListItem)
        Dim table = New BuildingInfo With {.Building = db.GetTable(Of Building) _
                      .Where(Function(t) t.DISABLED = False) _
                      .OrderBy(Function(t) t.SEQ_ID) _
                                          }
        ' First throws when no enabled building exists; otherwise the lowest one is the default.
        Dim building_first As Integer = table.Building.First.SEQ_ID

        For Each obj In table.Building
            building_list.Add(New SelectListItem With {.Text = obj.BUILDING_NAME, .Value = obj.SEQ_ID})
        Next
        Dim building As SelectList
        'ドロップダウンリスト
        If new_room Is Nothing Then
            ' First visit: the lowest enabled building is preselected. Otherwise the draft's
            ' BuildingID is selected.
            building = New SelectList(building_list, "Value", "Text", building_first)
        Else
            building = New SelectList(building_list, "Value", "Text", new_room.BuildingID)
        End If
        ViewData("building") = building

        '時間設定
        Dim start_time_list As New List(Of SelectListItem)  '時間開始（30分単位）
        Dim end_time_list As New List(Of SelectListItem)    '時間終了（30分単位）
        '時間帯の設定
        For hh = 0 To 24                        '時間
            For mm = 0 To 59 Step 30            '分
                Dim start_at = String.Format("{0:00}{1:00}", hh, mm)
                Dim text = String.Format("{0:00}:{1:00}", hh, mm)           'ラベル表示用
                start_time_list.Add(New SelectListItem With {.Text = text, .Value = start_at})
                end_time_list.Add(New SelectListItem With {.Text = text, .Value = start_at})

                ' Exit For leaves the inner loop right after 24:00 is added. Because hh 24 is the
                ' last outer pass, these lists hold the same 49 entries, "0000" to "2400", as in
                ' EditRoom.
                If hh = 24 And mm = 0 Then Exit For

            Next
        Next
        Dim time_start As SelectList
        If new_room Is Nothing Then
            ' Both lists default to "0000" on a first visit, so submitting without changing them
            ' fails the StartTime < EndTime check.
            time_start = New SelectList(start_time_list, "Value", "Text", "0000")
        Else
            time_start = New SelectList(start_time_list, "Value", "Text", new_room.StartTime)
        End If
        ViewData("start_time") = time_start
        Dim time_end As SelectList
        If new_room Is Nothing Then
            time_end = New SelectList(end_time_list, "Value", "Text", "0000")
        Else
            time_end = New SelectList(end_time_list, "Value", "Text", new_room.EndTime)
        End If
        ViewData("end_time") = time_end

        If new_room Is Nothing Then
            ' A fresh model with Disabled False is created only after the dropdowns, so the
            ' selections above use the first-visit defaults.
            new_room = New NewRoom
            new_room.Disabled = False
        Else
            ' Name and comment are refilled only from an existing draft; on a first visit these
            ' ViewData keys stay unset.
            ViewData("room_value") = new_room.RoomName
            ViewData("comment_value") = new_room.Comment
        End If


        ' The model carries Disabled and the other fields to the form.
        Return View(new_room)
    End Function

    ''' <summary>
    ''' 新規会議室の登録（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function NewRoom(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' 戻る discards the draft and returns to the room list.
        If collection("button") = "戻る" Then
            Session("NewRoom") = Nothing
            Return RedirectToAction("ListRoom", "Home")
        ElseIf collection("button") = "確認" Then
            ' Trimmed in place; either field missing would throw.
            collection("room") = collection("room").Trim()
            collection("comment") = collection("comment").Trim()

            Dim new_room As New NewRoom
            new_room.RoomName = collection("room")
            new_room.Comment = collection("comment")
            ' CInt throws if the posted building id is missing or not numeric.
            new_room.BuildingID = CInt(collection("building"))
            new_room.StartTime = collection("start_time")
            new_room.EndTime = collection("end_time")
            ' Takes the first value posted under "disabled", as in the other admin forms.
            new_room.Disabled = Request.Form.GetValues("disabled")(0)

            If new_room.RoomName = "" Then             'ルーム名必須
                ModelState.AddModelError("", "会議室名は必須です")
            End If
            If new_room.RoomName.Length > 40 Then            'ルーム名の文字数を40文字以内にする
                ModelState.AddModelError("", "会議室名は４０文字以内で入力してください")
            End If
            If Util.IncludeSpecialCharacter(new_room.RoomName) = True Then '機種依存文字をチェック
                ModelState.AddModelError("", "会議室名に機種依存文字は使えません")
            End If
            If new_room.Comment.Length > 256 Then            'コメントは256文字以内
                ModelState.AddModelError("", "コメントは256文字以内で入力してください")
            End If
            If Util.IncludeSpecialCharacter(new_room.Comment) = True Then '機種依存文字をチェック
                ModelState.AddModelError("", "コメントに機種依存文字は使えません")
            End If

            ' Same strict rule as the room edit: an opening window like "0900" to "0900" is
            ' rejected.
            If new_room.StartTime >= new_room.EndTime Then
                ModelState.AddModelError("", "予約可能時間帯の指定が不正です")
            End If

            ' The draft is saved even when invalid, so NewRoom() can refill the form.
            Session("NewRoom") = new_room
            If ModelState.IsValid = False Then
                ' A direct call keeps ModelState, so the errors are shown with the refilled form.
                Return NewRoom()
            End If

            ' Redirect after POST; the confirm page reads the draft from the session.
            Return RedirectToAction("NewRoomConfirm", "Home")

        Else
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' 新規会議室の登録（管理者向け）
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function NewRoomConfirm() As System.Web.Mvc.ActionResult
        ' Without a validated draft the page goes to Maintenance.
        Dim new_room As NewRoom = TryCast(Session("NewRoom"), NewRoom)
        If new_room Is Nothing Then
            '不正なアクセス
            Return RedirectToAction("Maintenance", "Home")
        End If
        Dim con As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(con)
        ' The building name is looked up by the draft's BuildingID; First throws if that building
        ' no longer exists.
        Dim building = (From t As Building In db.GetTable(Of Building) _
                        Where t.SEQ_ID = new_room.BuildingID _
                       ).Select(Function(t) t.BUILDING_NAME).First
        '画面からはビル名が必要なので
        new_room.BuildingName = building
        ' Name, comment and building name are HTML-encoded for display.
        ViewData("room") = Util.GetHtmlEncode(new_room.RoomName)
        ViewData("comment") = Util.GetHtmlEncode(new_room.Comment)
        ViewData("building") = Util.GetHtmlEncode(new_room.BuildingName)
        ' Times are shown as "HH:mm", e.g. "0000" becomes "00:00".
        ViewData("start_time") = new_room.StartTime.Substring(0, 2) & ":" & new_room.StartTime.Substring(2, 2)
        ViewData("end_time") = new_room.EndTime.Substring(0, 2) & ":" & new_room.EndTime.Substring(2, 2)
        ViewData("disabled") = new_room.Disabled

        Return View()
    End Function

    ''' <summary>
    ''' 新規会議室の登録（管理者向け）
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function NewRoomConfirm(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' 戻る keeps the draft, so the entry form comes back filled.
        If collection("button") = "戻る" Then
            Return RedirectToAction("NewRoom", "Home")
        ElseIf collection("button") = "保存" Then

            '新規会議室登録
            'データチェック
            Dim new_room As NewRoom = TryCast(Session("NewRoom"), NewRoom)
            ' Checked at save time too, since the draft may be gone after expiry or an earlier
            ' save.
            If new_room Is Nothing Then
                '不正なアクセス
                Return RedirectToAction("Maintenance", "Home")
            End If

            Dim con As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(con)

            'insert実行
            Try
                ' Insert and SubmitChanges share one Try; on failure the draft is kept and the
                ' user goes to Maintenance.
                db.InsertRoom(new_room.RoomName, new_room.Comment, new_room.BuildingID, new_room.StartTime, new_room.EndTime, new_room.Disabled)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            'データの保持
            Session("NewRoom") = Nothing
            ' The draft was cleared first, so repeating the 保存 post goes to Maintenance instead of
            ' inserting again.
            Session("MessageBoxTitle") = "会議室の登録"
            Session("MessageBoxMessage") = "会議室の登録が完了しました"
            Return RedirectToAction("MessageBox", "Home")

        Else
            Return RedirectToAction("Maintenance", "Home")
        End If
    End Function

    ''' <summary>
    ''' 戻る
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function MessageBox() As System.Web.Mvc.ActionResult
        ' Shows the title and message left by the last completed operation; if none was set, both
        ' values are Nothing.
        ViewData("MessageBoxTitle") = Session("MessageBoxTitle")
        ViewData("MessageBoxMessage") = Session("MessageBoxMessage")
        Return View()
    End Function

    ''' <summary>
    ''' 戻る
    ''' </summary>
    ''' <param name="collection">フォームデータ</param>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    <HttpPost()> _
    Function MessageBox(ByVal collection As FormCollection) As System.Web.Mvc.ActionResult
        ' The keys are cleared before leaving, so a later direct visit shows no stale message.
        Session("MessageBoxTitle") = Nothing
        Session("MessageBoxMessage") = Nothing
        Return RedirectToAction("Index", "Home")
    End Function

    ''' <summary>
    ''' 偶然メンテナンス中にアクセスがあった場合
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function Maintenance() As System.Web.Mvc.ActionResult
        ' Every rejected access, unknown button value, missing session copy and failed database
        ' call across this controller redirects here.
        Return View()
    End Function

    ''' <summary>
    ''' バージョン表示専用ページ
    ''' </summary>
    ''' <returns>ActionResult</returns>
    ''' <remarks>
    ''' </remarks>
    Function About() As System.Web.Mvc.ActionResult
        ' Static page with no data; no model or ViewData is prepared.
        Return View()
    End Function

End Class
