Imports System.Web.Mvc
Imports System.Transactions

''' <summary>
''' Serves the user maintenance screens: listing users, editing a user, registering a new user and
''' changing a password. Each change runs as input screen, then confirm screen, then save, and the
''' entered values travel between these steps in Session under "EditUserData", "NewUserData" and
''' "PasswordChangeData". A save stores a title and message in Session and redirects to MessageBox,
''' whose POST clears them and returns to the user list.
''' </summary>
Public Class UserController
    Inherits System.Web.Mvc.Controller

    ' ユーザメンテナンス画面
    ' GET: /User/UserManager
    Function UserManager() As ActionResult
        ' Every action here except the two MessageBox actions starts with this check, and a
        ' missing AccountInfo in Session sends the request to Home/Maintenance. The same redirect
        ' also serves as the error exit for database failures and missing step data.
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Return View()
    End Function

    ' ユーザメンテナンス画面
    ' POST: /User/UserManager
    <HttpPost()> _
    Function UserManager(ByVal collection As FormCollection) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' Buttons are recognised by their label text (search, previous page, next page), so the
        ' labels in the view and these literals must match exactly.
        If collection("button") = "検索" _
            Or collection("button") = "前頁" _
            Or collection("button") = "次頁" Then

            ' The trimmed value is written back into the collection so that the query filter and
            ' the redisplayed search box both use the trimmed ID.
            collection("operator_id") = collection("operator_id").Trim()
            ViewData("operator_id_value") = collection("operator_id")

            ' データベース操作用クラスを用意
            Dim constr As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(constr)

            ' 画面に渡すデータをデータベースから取得
            Dim data As New DBModelMstUser
            ' The current page number lives in Session across posts and starts at 0 when absent.
            ' Search resets it to 0, and previous and next step it by one from the stored value.
            Dim page As Integer = If(Session("user_page"), 0)
            If collection("button") = "検索" Then
                page = 0
            ElseIf collection("button") = "前頁" Then
                page = page - 1
            ElseIf collection("button") = "次頁" Then
                page = page + 1
            End If
            Session("user_page") = page

            Dim page_size As Integer = Util.GetAppSetting("PageSizeUserList")
            Dim page_no As Integer = page
            Dim total_count As Integer = 0
            Try
                ' Count runs the same filter as the page query below, so the total covers all
                ' matches and not only the current page. The Where uses Contains, which matches by
                ' substring, so an empty search string matches all IDs.
                total_count = (From u In db.GetTable(Of MstUser)() _
                              Where u.OPERATOR_ID.Contains(collection("operator_id")) _
                              Order By u.OPERATOR_ID _
                              Select New UserData With {
                              .OPERATOR_ID = u.OPERATOR_ID,
                              .OPERATOR_NAME = u.OPERATOR_NAME,
                              .DATE_CREATED = u.DATE_CREATED,
                              .DISABLED = u.DISABLED,
                              .LOCK = u.LOCK}).Count

                ' Rows are ordered by OPERATOR_ID before Skip and Take, which keeps page
                ' boundaries stable. For example, with a page size of 10, page 2 skips 20 rows and
                ' takes rows 21–30.
                data.UserData = (From u In db.GetTable(Of MstUser)() _
                              Where u.OPERATOR_ID.Contains(collection("operator_id")) _
                              Order By u.OPERATOR_ID _
                              Select New UserData With {
                              .OPERATOR_ID = u.OPERATOR_ID,
                              .OPERATOR_NAME = u.OPERATOR_NAME,
                              .DATE_CREATED = u.DATE_CREATED,
                              .DISABLED = u.DISABLED,
                              .LOCK = u.LOCK}).Skip(page_no * page_size).Take(page_size)
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            data.CurrentPage = page_no

            If page_no = 0 Then
                data.HasPrevPage = False
            Else
                data.HasPrevPage = True
            End If

            ' A next page exists only when rows remain past the end of this page. For example,
            ' with a page size of 10 and 25 matches, page 1 ends at 20, and 20 < 25 shows next;
            ' page 2 ends at 30, and 30 is not below 25, so there is no next.
            If ((page_no * page_size) + page_size) < total_count Then
                data.HasNextPage = True
            Else
                data.HasNextPage = False
            End If
            Return View(data)

        ElseIf collection("button") = "新規登録" Then
            ' The new-registration button leaves the list for the NewUser input screen.
            Return RedirectToAction("NewUser", "User")
        End If

        ' Any other button value renders the list view with no model.
        Return View()
    End Function

    ' ユーザ編集
    ' GET: /User/EditUser/{OPERATOR_ID}
    Function EditUser(ByVal id As String) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim EditUserData As EditUserData = TryCast(Session("EditUserData"), EditUserData)
        Dim constr As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(constr)

        ' Values in Session are reused only when they belong to the requested ID; this is how
        ' returning from the confirm screen shows the edited values instead of the stored ones.
        ' Otherwise the user is reloaded from the database.
        If EditUserData Is Nothing OrElse EditUserData.OPERATOR_ID <> id Then
            ' ユーザーマスタをデータベースから取得
            Dim user As MstUser
            user = (From r In db.GetTable(Of MstUser)() _
               Where r.OPERATOR_ID = id _
               Select r).FirstOrDefault()
            ' An ID with no matching user is treated as a system error.
            If user Is Nothing Then Return RedirectToAction("Maintenance", "Home")

            EditUserData = New EditUserData
            EditUserData.OPERATOR_ID = user.OPERATOR_ID
            EditUserData.OPERATOR_NAME = user.OPERATOR_NAME
            EditUserData.DISABLED = user.DISABLED
            EditUserData.LOCK = user.LOCK
        End If

        ' 画面に渡す値を設定
        ViewData("operator_id_value") = EditUserData.OPERATOR_ID
        ViewData("operator_name_value") = EditUserData.OPERATOR_NAME

        Return View(EditUserData)
    End Function

    ' ユーザ編集
    ' POST: /User/EditUser/{OPERATOR_ID}
    <HttpPost()> _
    Function EditUser(ByVal id As String, ByVal collection As FormCollection) As ActionResult

        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' Back discards the pending edit, so the next EditUser GET reloads the user from the
        ' database.
        If collection("button") = "戻る" Then
            Session("EditUserData") = Nothing
            Return RedirectToAction("UserManager", "User")
        End If

        ' The name is trimmed before validation, so the length and required checks apply to the
        ' trimmed text.
        collection("operator_name") = collection("operator_name").Trim()
        ViewData("operator_id_value") = id
        ViewData("operator_name") = collection("operator_name")

        ' リクエスト値をユーザ情報入力値チェック用データに格納
        Dim data As New EditUserData
        data.OPERATOR_ID = id
        data.OPERATOR_NAME = collection("operator_name")

        ' Only the first submitted value for each of these fields is taken.
        data.DISABLED = Request.Form.GetValues("disabled")(0)
        data.LOCK = Request.Form.GetValues("lock")(0)

        ' 入力値チェック
        If collection("operator_name") = "" Then
            ModelState.AddModelError("", "オペレータ名は必須項目です")
        End If
        ' The name must be at most 20 characters; a 21-character name adds an error. All checks
        ' run and collect their errors before the single IsValid test.
        If collection("operator_name").Length > 20 Then
            ModelState.AddModelError("", "オペレータ名は20文字以内で入力してください")
        End If

        ' 機種依存文字チェック
        If (Util.IncludeSpecialCharacter(collection("operator_name"))) Then
            ModelState.AddModelError("", "オペレータ名に機種依存文字は使えません")
        End If

        If ModelState.IsValid = False Then
            ' The view is redisplayed with the entered data and the collected errors, and nothing
            ' goes into Session.
            Return View(data)
        End If

        ' The validated values are handed to the confirm step through Session. The confirm GET and
        ' POST both read this key and redirect to Maintenance if it is missing.
        Session("EditUserData") = data
        Return RedirectToAction("EditUserConfirm", "User")
    End Function

    ' ユーザ編集確認
    ' GET: /User/EditUserConfirm
    Function EditUserConfirm() As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)

        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' セッションより値を取得
        Dim EditUserData As EditUserData = TryCast(Session("EditUserData"), EditUserData)

        ' Reaching the confirm screen without first passing EditUser POST leaves no step data,
        ' which is treated as a system error.
        If EditUserData Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' 画面に渡す値を設定
        ViewData("operator_id") = EditUserData.OPERATOR_ID
        ViewData("operator_name") = EditUserData.OPERATOR_NAME
        ViewData("lock") = EditUserData.LOCK
        ViewData("disabled") = EditUserData.DISABLED

        Return View()
    End Function

    ' ユーザ編集確認
    ' POST: /User/EditUserConfirm
    <HttpPost()> _
    Function EditUserConfirm(ByVal collection As FormCollection) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim EditUserData As EditUserData = TryCast(Session("EditUserData"), EditUserData)
        If EditUserData Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        If collection("button") = "戻る" Then
            ' Back routes to EditUser with this ID while keeping the Session data. EditUser GET
            ' then finds a matching OPERATOR_ID and shows the edited values.
            Return RedirectToAction("EditUser/" + EditUserData.OPERATOR_ID, "User")
        End If

        ' データベースにユーザー情報を登録
        Dim constr As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(constr)

        ' scope.Complete is reached only after SubmitChanges succeeds. If an exception is thrown,
        ' the Return inside the Using disposes the scope without completing it, so the update is
        ' not committed.
        Using scope As New TransactionScope()
            Try
                ' Arguments are passed in the order ID, name, LOCK, DISABLED.
                db.updateUserMst(EditUserData.OPERATOR_ID, _
                                  EditUserData.OPERATOR_NAME, _
                                  EditUserData.LOCK, _
                                  EditUserData.DISABLED)

                db.SubmitChanges()
                scope.Complete()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try
        End Using

        Session("MessageBoxTitle") = "ユーザ更新完了"
        Session("MessageBoxMessage") = "ユーザ更新が完了しました"
        ' The step data is cleared only after a successful save, so a failed save leaves it in
        ' Session.
        Session("EditUserData") = Nothing
        Return RedirectToAction("MessageBox", "User")
    End Function

    ' 新規ユーザ登録
    ' GET: /User/NewUser
    Function NewUser() As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim NewUserData As NewUserData = TryCast(Session("NewUserData"), NewUserData)

        Dim constr As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(constr)

        ' Data in Session here means the user came back from the confirm screen, so the ID and
        ' name are refilled. The password fields are not refilled.
        If Not NewUserData Is Nothing Then
            ' 画面に渡す値を設定
            ViewData("operator_id_value") = NewUserData.OPERATOR_ID
            ViewData("operator_name_value") = NewUserData.OPERATOR_NAME
        End If

        Return View()
    End Function

    ' 新規ユーザ登録
    ' POST: /User/NewUser
    <HttpPost()> _
    Function NewUser(ByVal collection As FormCollection) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        If collection("button") = "戻る" Then
            Return RedirectToAction("UserManager", "User")
        End If

        ' All four inputs are trimmed first, so every later check, including the password match,
        ' compares trimmed values.
        collection("operator_id") = collection("operator_id").Trim()
        collection("operator_name") = collection("operator_name").Trim()
        collection("password") = collection("password").Trim()
        collection("password2") = collection("password2").Trim()

        ' 入力値をセット
        ViewData("operator_id_value") = collection("operator_id")
        ViewData("operator_name_value") = collection("operator_name")

        ' エラーチェック

        ' データベース操作オブジェクト生成
        Dim constr As String = Util.GetConnectionString()
        Dim db As New MeetingRoomDBDataContext(constr)

        ' The duplicate check only queries the database for a non-empty ID; an empty ID gets the
        ' required-field error instead.
        If collection("operator_id") = "" Then
            ModelState.AddModelError("", "オペレータIDは必須項目です")
        Else
            Dim q As IQueryable(Of MstUser)
            q = From t In db.GetTable(Of MstUser)() _
                   Where t.OPERATOR_ID = collection("operator_id") _
                   Select t

            If q.Count > 0 Then
                ModelState.AddModelError("", "オペレータID(" + collection("operator_id") + ")はすでに登録されています")
            End If
        End If
        ' The format and length checks run whether or not the ID is empty or duplicated, so one ID
        ' can collect several errors. The ID must also be no longer than 10 characters.
        If Not Util.IsAlphaNumeric(collection("operator_id")) Then
            ModelState.AddModelError("", "オペレータIDは半角英数字で入力してください")
        End If
        If collection("operator_id").Length > 10 Then
            ModelState.AddModelError("", "オペレータIDは10文字以内で入力してください")
        End If

        If collection("operator_name") = "" Then
            ModelState.AddModelError("", "オペレータ名は必須項目です")
        End If
        If collection("operator_name").Length > 20 Then
            ModelState.AddModelError("", "オペレータ名は20文字以内で入力してください")
        End If

        ' 機種依存文字チェック
        If (Util.IncludeSpecialCharacter(collection("operator_name"))) Then
            ModelState.AddModelError("", "オペレータ名に機種依存文字は使えません")
        End If

        If collection("password") = "" Then
            ModelState.AddModelError("", "パスワードは必須項目です")
        Else
            ' Password rules are applied only to a non-empty password. The error text states the
            ' expected rule: 6 to 20 half-width alphanumerics including an uppercase letter, a
            ' lowercase letter and a digit.
            If Not Util.ValidatePassword(collection("password")) Then
                ModelState.AddModelError("", "パスワードは半角英数字6文字-20文字で入力してください。また、英大文字、英小文字、数字の3種類の文字を含む必要があります。")
            End If
        End If

        If collection("password") <> collection("password2") Then
            ModelState.AddModelError("", "パスワードとパスワード(確認)が異なっています")
        End If

        If ModelState.IsValid = False Then
            ' On error the view is redisplayed with the ID and name from ViewData set above.
            Return View()
        End If

        ' セッションに値を保存
        Dim NewUserData As New NewUserData
        NewUserData.OPERATOR_ID = collection("operator_id")
        NewUserData.OPERATOR_NAME = collection("operator_name")
        ' The password is stored in Session as entered; hashing happens only at save time in
        ' NewUserConfirm POST.
        NewUserData.PASSWORD = collection("password")
        Session("NewUserData") = NewUserData
        Return RedirectToAction("NewUserConfirm", "User")
    End Function

    ' 新規ユーザ登録確認
    ' GET: /User/NewUserConfirm
    Function NewUserConfirm() As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim NewUserData As NewUserData = TryCast(Session("NewUserData"), NewUserData)
        If NewUserData Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ViewData("operator_id") = NewUserData.OPERATOR_ID
        ViewData("operator_name") = NewUserData.OPERATOR_NAME
        ' A fixed mask is shown so the entered password never reaches the confirm view.
        ViewData("password") = "**********"

        Return View()
    End Function


    ' 新規ユーザ登録確認
    ' POST: /User/NewUserConfirm
    <HttpPost()> _
    Function NewUserConfirm(ByVal collection As FormCollection) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim NewUserData As NewUserData = TryCast(Session("NewUserData"), NewUserData)
        If NewUserData Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        If collection("button") = "戻る" Then
            ' Back keeps NewUserData in Session so that NewUser GET can refill the form.
            Return RedirectToAction("NewUser", "User")
        End If

        If collection("button") = "保存" Then
            ' Only the SHA-256 result from Crypt is passed to the database, never the entered
            ' password.
            Dim password_hash As String = Crypt.EncryptSHA256(NewUserData.PASSWORD)

            ' データベースにユーザー情報を登録
            Dim constr As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(constr)
            ' As in the edit save, the transaction commits only if insertUserMst and SubmitChanges
            ' both succeed; any exception leaves the scope uncompleted and redirects to
            ' Maintenance.
            Using scope As New TransactionScope()
                Try
                    db.insertUserMst(NewUserData.OPERATOR_ID, password_hash, NewUserData.OPERATOR_NAME)
                    db.SubmitChanges()
                    scope.Complete()
                Catch ex As Exception
                    Return RedirectToAction("Maintenance", "Home")
                End Try
            End Using

            Session("MessageBoxTitle") = "ユーザ登録完了"
            Session("MessageBoxMessage") = "ユーザ登録が完了しました"
            Session("NewUserData") = Nothing
            Return RedirectToAction("MessageBox", "User")
        End If

        ' A button value other than back or save redisplays the confirm view.
        Return View()
    End Function

    ' パスワード変更
    ' GET: /User/PasswordChange
    Function PasswordChange(ByVal id As String) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' A pending PasswordChangeData in Session takes precedence over the route ID. This lets
        ' the POST below reuse this action to redisplay the form with the ID it stored.
        Dim PasswordChangeData As PasswordChangeData = TryCast(Session("PasswordChangeData"), PasswordChangeData)
        If PasswordChangeData Is Nothing Then
            ViewData("operator_id") = id
        Else
            ViewData("operator_id") = PasswordChangeData.OPERATOR_ID
        End If

        Return View()
    End Function

    ' パスワード変更
    ' POST: /User/PasswordChange
    <HttpPost()> _
    Function PasswordChange(ByVal id As String, ByVal collection As FormCollection) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        If collection("button") = "戻る" Then
            Return RedirectToAction("UserManager", "User")
        End If

        ' Validation runs only for the confirm button; any other value falls through to render the
        ' view.
        If collection("button") = "確認" Then
            ' 入力値チェック
            If collection("password") = "" Then
                ModelState.AddModelError("", "パスワードは必須項目です")
            Else
                If Not Util.ValidatePassword(collection("password")) Then
                    ModelState.AddModelError("", "パスワードは半角英数字6文字-20文字で入力してください。また、英大文字、英小文字、数字の3種類の文字を含む必要があります。")
                End If
            End If

            If collection("password") <> collection("password2") Then
                ModelState.AddModelError("", "パスワードとパスワード(確認)が異なっています")
            End If

            Dim data As New PasswordChangeData
            data.OPERATOR_ID = id
            data.PASSWORD = collection("password")
            ' The data is saved to Session before the validity test, because the redisplay below
            ' reads the operator ID from Session.
            Session("PasswordChangeData") = data

            ' 入力エラーのとき、画面をリロード
            If ModelState.IsValid = False Then
                ' This calls the GET action directly instead of redirecting, so ModelState and its
                ' errors stay in the same request and are shown on the redisplayed form.
                Return PasswordChange(id)
            End If

            Return RedirectToAction("PasswordChangeConfirm", "User")

        End If
        Return View()
    End Function

    ' パスワード変更確認
    ' GET: /User/PasswordChangeConfirm
    Function PasswordChangeConfirm() As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)

        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim PasswordChangeData As PasswordChangeData = TryCast(Session("PasswordChangeData"), PasswordChangeData)

        ' パスワード変更データがない場合にはシステムエラー
        If PasswordChangeData Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' 画面にデータを送る
        ViewData("operator_id") = PasswordChangeData.OPERATOR_ID
        ' The password is masked here as on the new-user confirm screen.
        ViewData("password") = "**********"

        Return View()
    End Function

    ' パスワード変更確認
    ' POST: /User/PasswordChangeConfirm
    <HttpPost()> _
    Function PasswordChangeConfirm(ByVal collection As FormCollection) As ActionResult
        Dim AccountInfo As AccountInfo = TryCast(Session("AccountInfo"), AccountInfo)
        If AccountInfo Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        Dim PasswordChangeData As PasswordChangeData = TryCast(Session("PasswordChangeData"), PasswordChangeData)

        ' パスワード変更情報がない場合システムエラー
        If PasswordChangeData Is Nothing Then
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' 戻るボタンがクリックされたときは再度パスワード変更画面を表示
        If collection("button") = "戻る" Then
            ' Back routes to PasswordChange with the stored ID, and PasswordChange GET keeps
            ' showing it because the Session data is still present.
            Return RedirectToAction("PasswordChange/" + PasswordChangeData.OPERATOR_ID, "User")
        End If

        ' 保存
        If collection("button") = "保存" Then
            ' The hash is computed from the password held in Session since the input step.
            Dim password_hash As String = Crypt.EncryptSHA256(PasswordChangeData.PASSWORD)

            ' データベースのパスワードを更新
            Dim constr As String = Util.GetConnectionString()
            Dim db As New MeetingRoomDBDataContext(constr)
            Try
                ' Unlike the edit and new-user saves, this update does not run inside a
                ' TransactionScope; a failure still redirects to Maintenance.
                db.updatePassword(PasswordChangeData.OPERATOR_ID, True, password_hash)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            Session("MessageBoxTitle") = "パスワード変更完了"
            Session("MessageBoxMessage") = "パスワード変更が完了しました"
            ' The step data is cleared only after the update succeeds.
            Session("PasswordChangeData") = Nothing
            Return RedirectToAction("MessageBox", "User")
        End If

        Return View()
    End Function

    ' メッセージボックス
    ' GET: /User/MessageBox
    Function MessageBox() As ActionResult
        ' The title and message are read from Session, where the save actions put them before
        ' redirecting here.
        ViewData("MessageBoxTitle") = Session("MessageBoxTitle")
        ViewData("MessageBoxMessage") = Session("MessageBoxMessage")
        Return View()
    End Function

    ' メッセージボックス
    ' POST: /User/MessageBox
    <HttpPost()> _
    Function MessageBox(ByVal collection As FormCollection) As ActionResult
        ' Closing the message clears both keys so a later visit to MessageBox does not show a
        ' stale message; the user is then returned to the list.
        Session("MessageBoxTitle") = Nothing
        Session("MessageBoxMessage") = Nothing
        Return RedirectToAction("UserManager", "User")
    End Function


End Class
