Imports Xunit

''' <summary>
''' Adds buildings through the NewBuilding form, its confirmation page and save, then checks them in
''' the building list, renames and disables one through EditBuilding, and probes the length check on
''' names. AddBuilding and BuildingId are shared with the reservation tests. BuildingId finds a
''' building's id by the list's EditBuilding link whose text is exactly the name, so names made
''' unique by Site.Unique keep one test from matching another test's rows.
''' </summary>
Public Class BuildingTests
    ''' <summary>Adds a building through NewBuilding, its confirmation and 保存.</summary>
    Public Shared Sub AddBuilding(site As Site, name As String, Optional disabled As Boolean = False)
        site.Open("/Home/NewBuilding")
        ' Checked sends "true" then "false", as an ASP.NET MVC check box with its hidden field
        ' does; "false" alone means unchecked.
        Dim flag = If(disabled, New String() {"disabled", "true", "disabled", "false"}, New String() {"disabled", "false"})
        Assert.Contains("ビルの新規登録確認", site.Post("/Home/NewBuilding", {"building", name, "button", "確認"}.Concat(flag).ToArray()))
        Assert.Contains("ビルの登録が終了しました", site.Post("/Home/NewBuildingConfirm", "button", "保存"))
    End Sub

    ''' <summary>The SEQ_ID that the building list links to for this name.</summary>
    Public Shared Function BuildingId(site As Site, name As String) As String
        Dim list = site.Post("/Home/ListBuilding", "button", "検索")
        ' When no link matches, the failed match's group value gives an empty string rather than
        ' an error.
        Return Text.RegularExpressions.Regex.Match(list, "/Home/EditBuilding/(\d+)"">" & name & "<").Groups(1).Value
    End Function

    <Fact>
    Public Sub AddingBuildingsListsThemWithTheirJapaneseNames()
        Dim site As New Site
        Dim first = Site.Unique("本社ビル"), second = Site.Unique("第二ビル")
        AddBuilding(site, first)
        AddBuilding(site, second)
        Dim list = site.Post("/Home/ListBuilding", "button", "検索")
        Assert.Contains(">" & first & "<", list)
        Assert.Contains(">" & second & "<", list)
    End Sub

    <Fact>
    Public Sub EditingRenamesAndDisablesABuilding()
        Dim site As New Site
        Dim name = Site.Unique("旧館"), renamed = Site.Unique("新館"), other = Site.Unique("別館")
        AddBuilding(site, name)
        AddBuilding(site, other)
        Dim id = BuildingId(site, name)
        Assert.Contains("value=""" & name & """", site.Open("/Home/EditBuilding/" & id))
        Assert.Contains("ビルの編集確認", site.Post("/Home/EditBuilding/" & id, "building", renamed, "disabled", "true", "disabled", "false", "button", "確認"))
        ' Opening a second building's edit page between confirm and save must not replace the
        ' pending edit: the save that follows still renames the first building.
        Assert.Contains("value=""" & other & """", site.Open("/Home/EditBuilding/" & BuildingId(site, other)))
        Assert.Contains("ビルの更新が終了しました", site.Post("/Home/EditBuildingConfirm", "button", "保存"))
        Dim list = site.Post("/Home/ListBuilding", "button", "検索")
        Assert.DoesNotContain(">" & name & "<", list)
        Assert.Matches(">" & renamed & "</a></td>\s*<td>無効</td>", list)
    End Sub

    <Fact>
    Public Sub AnEmptyOrTooLongBuildingNameIsRefused()
        Dim site As New Site
        site.Open("/Home/NewBuilding")
        Assert.Contains("ビル名は必須です", site.Post("/Home/NewBuilding", "building", " ", "disabled", "false", "button", "確認"))
        ' 41 characters are refused and exactly 40 accepted, so the limit counts characters, not
        ' bytes.
        Dim html = site.Post("/Home/NewBuilding", "building", New String("棟"c, 41), "disabled", "false", "button", "確認")
        Assert.Contains("ビル名は４０文字以内で入力してください", html)
        Assert.Equal("/Home/NewBuilding", site.Path)
        Assert.Contains("ビルの新規登録確認", site.Post("/Home/NewBuilding", "building", New String("棟"c, 40), "disabled", "false", "button", "確認"))
    End Sub
End Class
