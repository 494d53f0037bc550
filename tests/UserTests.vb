Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit creates a new instance for each test, so each test gets its own Site and a freshly created
''' operator who is logged on.
''' </summary>
Public Class UserTests
    Private ReadOnly Site As New Site

    ''' <summary>Every test here works as a logged-on operator.</summary>
    Public Sub New()
        AccountTests.LogOn(Site, AccountTests.CreateOperator("Secret12"), "Secret12")
    End Sub

    Private Function NewUser(id As String, name As String, password As String, Optional password2 As String = Nothing) As String
        ' When password2 is Nothing it repeats password, so the confirmation field matches unless
        ' a test passes a different one.
        Return Site.Post("/User/NewUser", "operator_id", id, "operator_name", name, "password", password,
                         "password2", If(password2, password), "button", "確認")
    End Function

    Private Function Search(id As String, Optional button As String = "検索") As String
        ' A paging button posts the same operator_id filter as the search it continues.
        Return Site.Post("/User/UserManager", "operator_id", id, "button", button)
    End Function

    ''' <summary>The cells of an operator's row in the user list: name, date created, disabled, lock.</summary>
    Private Function Row(id As String) As String
        ' This takes everything between the operator's id link cell and the next cell that starts
        ' with a link. Singleline lets the lazy .*? run across line breaks. The cells are joined
        ' with "|", so a row whose disabled cell reads 無効 and whose lock cell is empty ends in
        ' "|無効|".
        Dim cells = Regex.Match(Search(id), "EditUser/" & id & """>" & id & "</a></td>(.*?)<td><a", RegexOptions.Singleline).Groups(1).Value
        Return String.Join("|", Regex.Matches(cells, "<td>(.*?)</td>").Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub AddingOperatorsChecksEachField()
        Site.Open("/User/NewUser")
        Dim first = Site.Unique("u"), second = Site.Unique("v")
        Assert.Contains("ユーザの新規登録確認", NewUser(first, "山田太郎", "Yamada12"))
        Assert.Contains("ユーザ登録が完了しました", Site.Post("/User/NewUserConfirm", "button", "保存"))
        Assert.Contains("ユーザの新規登録確認", NewUser(second, "佐藤花子", "Satou123"))
        Assert.Contains("ユーザ登録が完了しました", Site.Post("/User/NewUserConfirm", "button", "保存"))
        Assert.StartsWith("山田太郎|", Row(first))
        Assert.StartsWith("佐藤花子|", Row(second))
        ' Each remaining case changes one field from otherwise valid values. Reusing first is
        ' refused as a duplicate, "ab-c" fails on the hyphen, and "abcdefghijk" has 11 characters,
        ' one over the limit.
        Assert.Contains("オペレータID(" & first & ")はすでに登録されています", NewUser(first, "山田", "Yamada12"))
        Assert.Contains("オペレータIDは半角英数字で入力してください", NewUser("ab-c", "山田", "Yamada12"))
        Assert.Contains("オペレータIDは10文字以内で入力してください", NewUser("abcdefghijk", "山田", "Yamada12"))
        ' A name of only a space counts as missing.
        Assert.Contains("オペレータ名は必須項目です", NewUser("abc", " ", "Yamada12"))
        ' "yamada12" is refused while "Yamada12" was accepted above, even though both are eight
        ' letters and digits.
        Assert.Contains("パスワードは半角英数字6文字-20文字で入力してください", NewUser("abc", "山田", "yamada12"))
        Assert.Contains("パスワードとパスワード(確認)が異なっています", NewUser("abc", "山田", "Yamada12", "Yamada13"))
        ' Refused posts stay on the form and do not redirect.
        Assert.Equal("/User/NewUser", Site.Path)
    End Sub

    <Fact>
    Public Sub SearchFindsPartOfTheIdAndPagesThroughTheResults()
        Dim prefix = Site.Unique("pg")
        For i = 1 To 12
            ' Twelve operators, prefix01 to prefix12, are inserted straight into the table, enough
            ' to need a second page.
            Site.Sql("INSERT INTO MstUser (OPERATOR_ID, ENCRYPTED_PASSWORD, OPERATOR_NAME, DATE_CREATED) VALUES (@0, 'x', @1, NOW())",
                     prefix & i.ToString("00"), "名前" & i)
        Next
        Dim ids = Function(html As String) String.Join(",", Regex.Matches(html, "EditUser/" & prefix & "(\d\d)""").Select(Function(m) m.Groups(1).Value))
        ' Dropping "pg" searches only the digits, so a match inside the id must also count. For
        ' example, "pg12345678" is searched as "12345678".
        Dim page1 = Search(prefix.Substring(2))
        ' A page holds ten rows. Only the first page offers 次頁, and it offers no 前頁.
        Assert.Equal("01,02,03,04,05,06,07,08,09,10", ids(page1))
        Assert.Contains("value=""次頁""", page1)
        Assert.DoesNotContain("value=""前頁""", page1)
        Dim page2 = Search(prefix.Substring(2), "次頁")
        Assert.Equal("11,12", ids(page2))
        Assert.DoesNotContain("value=""次頁""", page2)
        Assert.Equal("01,02,03,04,05,06,07,08,09,10", ids(Search(prefix.Substring(2), "前頁")))
        Search(prefix.Substring(2), "次頁")
        ' After moving to page two, a fresh search starts on page one again. prefix & "1" matches
        ' 10, 11 and 12 but not 01.
        Assert.Equal("10,11,12", ids(Search(prefix & "1")))
    End Sub

    <Fact>
    Public Sub EditingRenamesUnlocksAndDisablesOperators()
        Dim renamed = AccountTests.CreateOperator("Secret12"), locked = AccountTests.CreateOperator("Secret12")
        ' The lock is set directly in the database, with FAILED_COUNT at 5.
        Site.Sql("UPDATE MstUser SET `LOCK` = TRUE, FAILED_COUNT = 5 WHERE OPERATOR_ID = @0", locked)
        ' One full edit: open the form, post 確認 with the name plus any flag fields, then 保存.
        Dim edit = Sub(id As String, name As String, flags As String())
                       Site.Open("/User/EditUser/" & id)
                       Assert.Contains("ユーザの編集確認", Site.Post("/User/EditUser/" & id, {"operator_name", name, "button", "確認"}.Concat(flags).ToArray()))
                       Assert.Contains("ユーザ更新が完了しました", Site.Post("/User/EditUserConfirm", "button", "保存"))
                   End Sub
        Assert.Contains("value=""担当" & renamed & """", Site.Open("/User/EditUser/" & renamed))
        Assert.Contains("オペレータ名は必須項目です", Site.Post("/User/EditUser/" & renamed, "operator_name", "", "disabled", "false", "lock", "false", "button", "確認"))
        ' A pending 確認, another operator's form and a 戻る run here before the edit calls that
        ' follow, and those calls must still succeed.
        Site.Post("/User/EditUser/" & renamed, "operator_name", "x", "disabled", "false", "lock", "false", "button", "確認")
        Assert.Contains("value=""担当" & locked & """", Site.Open("/User/EditUser/" & locked))
        Site.Post("/User/EditUser/" & renamed, "operator_name", "x", "disabled", "false", "lock", "false", "button", "戻る")
        edit(renamed, "改名後", {"disabled", "true", "disabled", "false", "lock", "false"})
        edit(locked, "担当" & locked, {"disabled", "false", "lock", "false"})
        Assert.EndsWith("|無効|", Row(renamed))
        Assert.StartsWith("改名後|", Row(renamed))
        ' With the lock cleared, both the disabled and lock cells are empty.
        Assert.EndsWith("||", Row(locked))
        Dim other As New Site
        ' A separate session logs on as the formerly locked operator. Landing on "/" shows that
        ' clearing the lock lets them in.
        AccountTests.LogOn(other, locked, "Secret12")
        Assert.Equal("/", other.Path)
    End Sub

    <Fact>
    Public Sub AResetPasswordIsAnInitialOneAtLogOn()
        Dim id = AccountTests.CreateOperator("Secret12")
        Site.Open("/User/PasswordChange/" & id)
        Assert.Contains("パスワードとパスワード(確認)が異なっています", Site.Post("/User/PasswordChange/" & id, "password", "Reset123", "password2", "Reset124", "button", "確認"))
        Dim confirm = Site.Post("/User/PasswordChange/" & id, "password", "Reset123", "password2", "Reset123", "button", "確認")
        Assert.Contains("オペレータID " & id, confirm)
        Assert.Contains("パスワード変更が完了しました", Site.Post("/User/PasswordChangeConfirm", "button", "保存"))
        ' A fresh session logs on with the reset password, and the page it returns must flag it as
        ' an initialised password.
        Assert.Contains("初期化されたパスワードです", AccountTests.LogOn(New Site, id, "Reset123"))
    End Sub

    <Fact>
    Public Sub EveryPageAsksForALoggedOnOperator()
        ' The guest never logs on. Every page, whether fetched or posted to, must end on
        ' /Home/Maintenance after redirects, since Path is the last request's path.
        Dim guest As New Site
        For Each page In {"/User/UserManager", "/User/NewUser", "/User/NewUserConfirm", "/User/EditUser/admin",
                          "/User/EditUserConfirm", "/User/PasswordChange/admin", "/User/PasswordChangeConfirm"}
            guest.Open(page)
            Assert.Equal("/Home/Maintenance", guest.Path)
            guest.Post(page, "button", "保存")
            Assert.Equal("/Home/Maintenance", guest.Path)
        Next
    End Sub
End Class
