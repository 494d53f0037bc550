Imports System.Security.Cryptography
Imports System.Text
Imports Xunit

''' <summary>
''' Drives the site's account pages through Site, checking log-on validation and log-off, password
''' change, lockout after repeated failures, the reset of the failure count, disabled operators, and
''' initial or expired passwords. CreateOperator puts each operator straight into MstUser under a
''' fresh id from Site.Unique, so every test works on its own row and failure counts never carry
''' over between tests. LogOn opens the log-on page before posting to it, as a browser would.
''' </summary>
Public Class AccountTests
    ''' <summary>Puts an operator row straight into MariaDB, its password hashed as the site hashes it.</summary>
    Public Shared Function CreateOperator(password As String, Optional initial As Boolean = False, Optional disabled As Boolean = False,
                                          Optional daysSinceChange As Integer = 0) As String
        Dim id = Site.Unique("op")
        ' Base64 of the unsalted SHA-256 of the UTF-8 bytes; if this differs from what the site
        ' computes, no operator made here can log on.
        Dim hash = Convert.ToBase64String(SHA256.HashData(Encoding.UTF8.GetBytes(password)))
        ' LAST_PASSWORD_CHANGE lies daysSinceChange days before now, and LOCK false with
        ' FAILED_COUNT 0 starts every operator unlocked with no failures; LOCK is backquoted
        ' because it is a reserved word in MariaDB.
        Site.Sql("INSERT INTO MstUser (OPERATOR_ID, ENCRYPTED_PASSWORD, OPERATOR_NAME, LAST_PASSWORD_CHANGE, INITIAL_PASSWORD, `LOCK`, " &
                 "FAILED_COUNT, DATE_CREATED, DISABLED) VALUES (@0, @1, @2, NOW() - INTERVAL @3 DAY, @4, FALSE, 0, NOW(), @5)",
                 id, hash, "担当" & id, daysSinceChange, initial, disabled)
        Return id
    End Function

    Public Shared Function LogOn(site As Site, id As String, password As String) As String
        site.Open("/Account/LogOn")
        Return site.Post("/Account/LogOn", "operator_id", id, "password", password, "button", "ログオン")
    End Function

    <Fact>
    Public Sub LoggingOnShowsTheNameAndLoggingOffEndsIt()
        Dim site As New Site
        Dim id = CreateOperator("Secret12")
        ' A single space must count as an empty operator id.
        Assert.Contains("オペレータIDを入力してください", LogOn(site, " ", "Secret12"))
        Assert.Contains("パスワードを入力してください", LogOn(site, id, ""))
        Dim home = LogOn(site, id, "Secret12")
        Assert.Equal("/", site.Path)
        Assert.Contains("<span id=""login-name"">担当" & id & "</span>", home)
        Dim after = site.Open("/Account/LogOff")
        Assert.DoesNotContain("login-name", after)
        Assert.Equal("/", site.Path)
    End Sub

    <Fact>
    Public Sub ChangingThePasswordChecksTheOldAndNewOnesThenSavesIt()
        Dim site As New Site
        Dim id = CreateOperator("Secret12", initial:=True)
        site.Open("/Account/PasswordChange")
        Dim change = Function(old As String, new1 As String, new2 As String) site.Post("/Account/PasswordChange",
            "operator_id", id, "old_password", old, "new_password", new1, "new_password2", new2, "button", "確認")
        Assert.Contains("オペレータIDまたは旧パスワードが間違っています", change("Wrong12", "Better34", "Better34"))
        ' The lower-case "better34" is refused while "Better34" passes below, so the check asks
        ' more than letters, digits and length alone.
        Assert.Contains("新パスワードは半角英数字6文字-20文字で入力してください", change("Secret12", "better34", "better34"))
        Assert.Contains("新パスワードと新パスワード(確認)が異なっています", change("Secret12", "Better34", "Better35"))
        Dim confirm = change("Secret12", "Better34", "Better34")
        Assert.Contains(id, confirm)
        Assert.Contains("**********", confirm)
        Assert.Contains("パスワード変更が完了しました", site.Post("/Account/PasswordChangeConfirm", "button", "保存"))
        ' Closing the message box lands on the log-on page, where the old password now fails and
        ' the new one works.
        site.Post("/Account/MessageBox", "button", "OK")
        Assert.Equal("/Account/LogOn", site.Path)
        Assert.Contains("ログインに失敗しました", LogOn(site, id, "Secret12"))
        LogOn(site, id, "Better34")
        Assert.Equal("/", site.Path)
    End Sub

    <Fact>
    Public Sub WrongPasswordsLockTheOperatorAtTheSetCount()
        Dim site As New Site
        Dim id = CreateOperator("Secret12")
        ' Five failures in a row; the sixth try with the right password then reports the lock, so
        ' the set count here is five.
        For i = 1 To 5
            Assert.Contains("ログインに失敗しました", LogOn(site, id, "Wrong12"))
        Next
        Assert.Contains("オペレータ(" & id & ")はロックされています", LogOn(site, id, "Secret12"))
        Assert.Equal("/Account/LogOn", site.Path)
    End Sub

    <Fact>
    Public Sub WrongOldPasswordsAtPasswordChangeLockTheOperatorToo()
        Dim site As New Site
        Dim id = CreateOperator("Secret12")
        Dim change = Function(old As String) site.Post("/Account/PasswordChange",
            "operator_id", id, "old_password", old, "new_password", "Better34", "new_password2", "Better34", "button", "確認")
        ' Wrong old passwords at PasswordChange count toward the same lock as failed log-ons, as
        ' the log-on after them shows.
        For i = 1 To 5
            Assert.Contains("オペレータIDまたは旧パスワードが間違っています", change("Wrong12"))
        Next
        Assert.Contains("オペレータ(" & id & ")はロックされています", change("Secret12"))
        Assert.Contains("オペレータ(" & id & ")はロックされています", LogOn(site, id, "Secret12"))
    End Sub

    <Fact>
    Public Sub ASuccessfulLogOnResetsTheFailedCount()
        Dim site As New Site
        Dim id = CreateOperator("Secret12")
        ' Four failures stay one below the lock; without the reset, the single failure after the
        ' good log-on would be the fifth and lock the operator, and the last log-on would not
        ' reach "/".
        For i = 1 To 4
            LogOn(site, id, "Wrong12")
        Next
        LogOn(site, id, "Secret12")
        site.Open("/Account/LogOff")
        Assert.Contains("ログインに失敗しました", LogOn(site, id, "Wrong12"))
        LogOn(site, id, "Secret12")
        Assert.Equal("/", site.Path)
    End Sub

    <Fact>
    Public Sub ADisabledOperatorIsRefused()
        Dim site As New Site
        Dim id = CreateOperator("Secret12", disabled:=True)
        Assert.Contains("オペレータ(" & id & ")は無効化されています", LogOn(site, id, "Secret12"))
        Assert.Contains("オペレータ(" & id & ")は無効化されています", site.Post("/Account/PasswordChange", "operator_id", id,
            "old_password", "Secret12", "new_password", "Better34", "new_password2", "Better34", "button", "確認"))
    End Sub

    <Fact>
    Public Sub TheSeedOperatorsInitialPasswordMustBeChanged()
        Dim site As New Site
        ' Relies on a seeded operator admin with the initial password Admin123; no log-in name on
        ' the home page shows the log-on did not complete.
        Assert.Contains("初期化されたパスワードです。パスワードを更新してください", LogOn(site, "admin", "Admin123"))
        Assert.DoesNotContain("login-name", site.Open("/Home/Index"))
    End Sub

    <Fact>
    Public Sub AnExpiredPasswordMustBeChanged()
        Dim site As New Site
        ' 91 days since the change is refused and 89 accepted, so the expiry limit lies between
        ' the two.
        Assert.Contains("パスワードの有効期限が過ぎています", LogOn(site, CreateOperator("Secret12", daysSinceChange:=91), "Secret12"))
        LogOn(site, CreateOperator("Secret12", daysSinceChange:=89), "Secret12")
        Assert.Equal("/", site.Path)
    End Sub
End Class
