Imports System.Web
Imports System.Web.Mvc
Imports System.Transactions

''' <summary>
''' Handles operator sign-in and sign-out and a two-step password change, and the session is the
''' only state carried between requests. LogOn checks the input, then the lock and disabled flags,
''' then the hashed password. On success it stores an AccountInfo under "AccountInfo" and updates
''' the login data; on failure it raises the failure count and may set the lock. PasswordChange
''' validates the old and new passwords and keeps the operator ID and new password under
''' "PasswordChangeData" for PasswordChangeConfirm, which hashes and saves the password on "保存" and
''' passes completion text through "MessageBoxTitle" and "MessageBoxMessage" to MessageBox.
''' Exceptions inside the database steps of LogOn and PasswordChangeConfirm redirect to Home's
''' Maintenance action.
''' </summary>
<HandleError()> _
Public Class AccountController
    Inherits System.Web.Mvc.Controller

    ''' <summary>
    ''' ログオン
    ''' </summary>
    Function LogOn() As ActionResult
        ' Plain GET shows the empty logon form; the POST overload does all the checking.
        Return View()
    End Function

    ''' <summary>
    ''' ログオン
    ''' </summary>
    <HttpPost()> _
    Function LogOn(ByVal collection As FormCollection) As ActionResult

        ' The password is hashed up front because checkPassword below is given this hash, not the
        ' entered text.
        Dim encrypted_password As String = Crypt.EncryptSHA256(collection("password"))
        ' Trimming writes back into the collection, so every later lookup and message uses the
        ' trimmed ID.
        collection("operator_id") = collection("operator_id").Trim()

        ' Both empty-field errors are collected before returning, so a form missing both fields
        ' shows two messages.
        If collection("operator_id") = "" Then
            ModelState.AddModelError("", "オペレータIDを入力してください")
        End If

        If collection("password") = "" Then
            ModelState.AddModelError("", "パスワードを入力してください")
        End If

        If Not ModelState.IsValid Then
            Return View()
        End If

        Dim connection_string As String = Util.GetConnectionString()
        Dim dc As MeetingRoomDBDataContext = New MeetingRoomDBDataContext(connection_string)
        Dim login As Boolean = False

        ' Any exception in this block ends in the Maintenance redirect at the Catch, including
        ' First() finding no row.
        Try
            'ロックのチェック
            Dim locked As Boolean = False
            ' checkUserLock fills locked through its first argument. The lock is checked before
            ' the password, so a locked operator is rejected even with the right password, and the
            ' failure count is not touched.
            dc.checkUserLock(locked, collection("operator_id"))
            If locked = True Then
                ' Adding the error makes ModelState invalid, so the following test is true and the
                ' form is shown again.
                ModelState.AddModelError("", "オペレータ(" + collection("operator_id") + ")はロックされています。管理者までご連絡ください")
                If Not ModelState.IsValid Then
                    Return View()
                End If
            End If

            '無効化フラグのチェック
            Dim disabled As Boolean = False
            ' Same pattern as the lock check: a disabled operator stops here before any password
            ' comparison.
            dc.checkUserDisabled(disabled, collection("operator_id"))
            If disabled = True Then
                ModelState.AddModelError("", "オペレータ(" + collection("operator_id") + ")は無効化されています。管理者までご連絡ください")
                If Not ModelState.IsValid Then
                    Return View()
                End If
            End If

            'パスワード認証
            dc.checkPassword(login, collection("operator_id"), encrypted_password)
            ' checkPassword sets login through its first argument. First() is used on success
            ' because the row is expected to exist; if it is absent, First() throws into the
            ' Catch.
            If login Then
                'パスワード認証成功の場合
                'MstUserのレコードを取得
                Dim mst_user As MstUser = dc.GetTable(Of MstUser)().Where(Function(u) u.OPERATOR_ID = collection("operator_id")).First()

                'AccountInfoオブジェクトにユーザー情報をセット
                Dim account_info As AccountInfo = New AccountInfo()
                account_info.IsLogin = True
                account_info.OPERATOR_ID = mst_user.OPERATOR_ID
                account_info.OPERATOR_NAME = mst_user.OPERATOR_NAME
                account_info.LAST_LOGIN_DATE = mst_user.LAST_LOGIN_DATE
                account_info.LAST_LOGIN_DATE2 = mst_user.LAST_LOGIN_DATE2
                ' DateTime.Parse throws into the Catch if the stored value does not parse.
                account_info.LAST_PASSWORD_CHANGE = DateTime.Parse(mst_user.LAST_PASSWORD_CHANGE)

                'パスワードの初期化チェック
                If mst_user.INITIAL_PASSWORD Then
                    ' This check and the expiry check both return before the session is set and
                    ' before the login date is updated, so the operator stays logged out until the
                    ' password is changed.
                    ModelState.AddModelError("", "初期化されたパスワードです。パスワードを更新してください")
                    If Not ModelState.IsValid Then
                        Return View()
                    End If
                End If

                'パスワードの有効期限チェック
                If account_info.LAST_PASSWORD_CHANGE.AddDays(CInt(Util.GetAppSetting("PasswordExpirationDay"))) < DateTime.Now Then
                    ' The password expires at the last change plus PasswordExpirationDay days.
                    ' With a setting of 90 and a change 100 days ago, the limit has passed by 10
                    ' days and logon is refused.
                    ModelState.AddModelError("", "パスワードの有効期限が過ぎています。パスワードを更新してください")
                    If Not ModelState.IsValid Then
                        Return View()
                    End If
                End If

                'セッションクリア
                Session.Clear()

                'セッションにAccountInfoオブジェクトをセット
                Session.Item("AccountInfo") = account_info

                'ユーザー関連の各種フラグを更新
                Using scope As TransactionScope = New TransactionScope()
                    ' The login-date update and the failed-count reset share one TransactionScope;
                    ' if anything throws before scope.Complete, neither change is kept.
                    dc.updateLastLoginDate(collection("operator_id"))
                    dc.resetFailedCount(collection("operator_id"))

                    dc.SubmitChanges()

                    ' Complete marks the scope to commit when the Using block disposes it.
                    scope.Complete()
                End Using

                'ログイン後のページへリダイレクト
                Return RedirectToAction("Index", "Home")
            Else
                'パスワード認証失敗の場合

                Using scope As TransactionScope = New TransactionScope()
                    'MstUserのレコードを取得
                    Dim mst_user As MstUser = dc.GetTable(Of MstUser)().Where(Function(u) u.OPERATOR_ID = collection("operator_id")).FirstOrDefault()

                    ' An unknown operator ID changes nothing in the database but still gets the
                    ' same generic failure message.
                    If mst_user IsNot Nothing Then
                        'パスワード失敗回数をインクリメント
                        dc.incrementFailedCount(collection("operator_id"))

                        '失敗回数が規定値に達している場合はロックフラグを'True'にする
                        If mst_user.FAILED_COUNT >= CInt(Util.GetAppSetting("PasswordFailedCount")) - 1 Then
                            ' FAILED_COUNT was read before the increment, hence the minus one.
                            ' With PasswordFailedCount 5, a row holding 4 means this is the fifth
                            ' failure, so the lock is set and the next attempt stops at the lock
                            ' check.
                            dc.updateUserLock(collection("operator_id"), True)
                        End If
                    End If

                    dc.SubmitChanges()

                    scope.Complete()
                End Using

                ' The message does not reveal whether the ID or the password was wrong.
                ModelState.AddModelError("", "ログインに失敗しました")
                Return View()
            End If

        Catch ex As Exception
            Return RedirectToAction("Maintenance", "Home")
        End Try

    End Function

    ''' <summary>
    ''' ログオフ
    ''' </summary>
    Function LogOff() As ActionResult
        ' Clearing the whole session drops AccountInfo and any pending password-change or message
        ' data.
        Session.Clear()
        Return RedirectToAction("Index", "Home")
    End Function

    ''' <summary>
    ''' パスワード変更ページ
    ''' </summary>
    Function PasswordChange() As ActionResult
        ' TryCast yields Nothing when no change is pending, so a first visit shows an empty ID
        ' field.
        Dim password_change_data As PasswordChangeData = TryCast(Session.Item("PasswordChangeData"), PasswordChangeData)

        If password_change_data IsNot Nothing Then
            Me.ViewData("operator_id_value") = password_change_data.OPERATOR_ID
        End If

        Return View()
    End Function

    ''' <summary>
    ''' パスワード変更ページ
    ''' </summary>
    <HttpPost()> _
    Function PasswordChange(ByVal collection As FormCollection) As ActionResult
        Dim connection_string As String = Util.GetConnectionString()
        Dim dc As MeetingRoomDBDataContext = New MeetingRoomDBDataContext(connection_string)

        ' Only the "確認" button runs validation; any other submit discards the pending data and
        ' returns to logon.
        If collection("button") = "確認" Then

            collection("operator_id") = collection("operator_id").Trim()
            ' Echoes the trimmed ID into the view so the field is refilled if errors redisplay the
            ' form.
            Me.ViewData("operator_id_value") = collection("operator_id")

            ' The ID and old-password checks stop at the first failure, while the new-password
            ' checks below always run, so errors from both groups appear together.
            If collection("operator_id") = "" Then
                ModelState.AddModelError("", "オペレータIDは必須項目です")
            ElseIf collection("old_password") = "" Then
                ModelState.AddModelError("", "旧パスワードは必須項目です")
            Else
                Dim encrypted_password As String = Crypt.EncryptSHA256(collection("old_password"))
                ' The query is deferred and only runs when Count() is evaluated, after the lock
                ' and disabled flags have been read.
                Dim used_users As IQueryable(Of MstUser) = dc.GetTable(Of MstUser)().Where(Function(t) t.OPERATOR_ID = collection("operator_id") AndAlso t.ENCRYPTED_PASSWORD = encrypted_password)

                'ロックと無効化フラグのチェック
                Dim locked As Boolean = False
                Dim disabled As Boolean = False
                ' Both flags are read before branching. The lock takes precedence over disabled,
                ' and either one skips the password comparison and the failure count.
                dc.checkUserLock(locked, collection("operator_id"))
                dc.checkUserDisabled(disabled, collection("operator_id"))
                If locked = True Then
                    ModelState.AddModelError("", "オペレータ(" + collection("operator_id") + ")はロックされています。管理者までご連絡ください")
                ElseIf disabled = True Then
                    ModelState.AddModelError("", "オペレータ(" + collection("operator_id") + ")は無効化されています。管理者までご連絡ください")
                ElseIf used_users.Count() = 0 Then
                    ModelState.AddModelError("", "オペレータIDまたは旧パスワードが間違っています")

                    'パスワード失敗回数をインクリメントし、規定値に達している場合はロックフラグを'True'にする
                    Dim mst_user As MstUser = dc.GetTable(Of MstUser)().Where(Function(u) u.OPERATOR_ID = collection("operator_id")).FirstOrDefault()
                    If mst_user IsNot Nothing Then
                        ' As in LogOn, a wrong old password raises the failure count and can set
                        ' the lock, using the count read before the increment.
                        dc.incrementFailedCount(collection("operator_id"))
                        If mst_user.FAILED_COUNT >= CInt(Util.GetAppSetting("PasswordFailedCount")) - 1 Then
                            dc.updateUserLock(collection("operator_id"), True)
                        End If
                    End If
                End If
            End If

            If collection("new_password") = "" Then
                ModelState.AddModelError("", "新パスワードは必須項目です")
            ElseIf Not Util.ValidatePassword(collection("new_password")) Then
                ModelState.AddModelError("", "新パスワードは半角英数字6文字-20文字で入力してください。また、英大文字、英小文字、数字の3種類の文字を含む必要があります。")
            End If
            ' This is compared even when new_password is empty, so an empty password with a
            ' non-empty confirmation gets both errors.
            If collection("new_password") <> collection("new_password2") Then
                ModelState.AddModelError("", "新パスワードと新パスワード(確認)が異なっています")
            End If

            If Not ModelState.IsValid Then
                Return View()
            End If

            Dim password_change_data As PasswordChangeData = New PasswordChangeData()
            password_change_data.OPERATOR_ID = collection("operator_id")
            ' The new password is kept as entered and is hashed only when saved on the
            ' confirmation page.
            password_change_data.PASSWORD = collection("new_password")

            Session.Item("PasswordChangeData") = password_change_data

            Return RedirectToAction("PasswordChangeConfirm", "Account")
        Else
            ' Clearing the pending data means a later visit to PasswordChangeConfirm sends the
            ' user back to the form.
            Session.Item("PasswordChangeData") = Nothing
            Return RedirectToAction("LogOn", "Account")
        End If

    End Function

    ''' <summary>
    ''' パスワード変更確認ページ
    ''' </summary>
    Function PasswordChangeConfirm() As ActionResult
        Dim password_change_data As PasswordChangeData = TryCast(Session.Item("PasswordChangeData"), PasswordChangeData)

        If password_change_data Is Nothing Then
            Return RedirectToAction("PasswordChange", "Account")
        End If

        Me.ViewData("operator_id") = password_change_data.OPERATOR_ID
        ' A fixed mask is shown, so neither the password nor its length reaches the page.
        Me.ViewData("password") = "**********"

        Return View()
    End Function

    ''' <summary>
    ''' パスワード変更確認ページ
    ''' </summary>
    <HttpPost()> _
    Function PasswordChangeConfirm(ByVal collection As FormCollection) As ActionResult
        Dim password_change_data As PasswordChangeData = TryCast(Session.Item("PasswordChangeData"), PasswordChangeData)

        ' Only "保存" saves; any other button returns to the form, where the pending ID is
        ' pre-filled.
        If collection("button") = "保存" Then
            ' Checked again on post because the session may have expired or been cleared since the
            ' GET.
            If password_change_data Is Nothing Then
                Return RedirectToAction("PasswordChange", "Account")
            End If

            'パスワード変更処理
            Dim connection_string As String = Util.GetConnectionString()
            Dim dc As MeetingRoomDBDataContext = New MeetingRoomDBDataContext(connection_string)

            'パスワードの暗号化
            Dim encrypted_password As String = Crypt.EncryptSHA256(password_change_data.PASSWORD)

            'データベースのパスワードを変更
            Try

                ' An exception here redirects to Maintenance and leaves the pending data in the
                ' session.
                dc.updatePassword(password_change_data.OPERATOR_ID, False, encrypted_password)
                dc.SubmitChanges()

            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            Session.Item("MessageBoxTitle") = "パスワード変更完了"
            Session.Item("MessageBoxMessage") = "パスワード変更が完了しました"
            ' Clearing the pending data makes a repeated save post redirect to PasswordChange
            ' instead of saving again.
            Session.Item("PasswordChangeData") = Nothing
            Return RedirectToAction("MessageBox", "Account")
        Else
            Return RedirectToAction("PasswordChange", "Account")
        End If
    End Function

    ''' <summary>
    ''' メッセージボックス画面
    ''' </summary>
    Function MessageBox() As ActionResult
        ' The title and message are read but not cleared here, so a refresh shows them again.
        Me.ViewData("MessageBoxTitle") = Session.Item("MessageBoxTitle")
        Me.ViewData("MessageBoxMessage") = Session.Item("MessageBoxMessage")

        Return View()
    End Function

    ''' <summary>
    ''' メッセージボックス画面
    ''' </summary>
    <HttpPost()> _
    Function MessageBox(ByVal collection As FormCollection) As ActionResult

        ' Leaving the message box removes its text so it is not shown on a later visit.
        Session.Item("MessageBoxTitle") = Nothing
        Session.Item("MessageBoxMessage") = Nothing

        Return RedirectToAction("LogOn", "Account")
    End Function

End Class
