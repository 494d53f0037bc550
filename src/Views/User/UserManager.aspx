<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of MeetingRoom.DBModelMstUser)" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ユーザメンテナンス</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ユーザメンテナンス</h2>
<% Using Html.BeginForm()%>
<p>オペレータID <%: Html.TextBox("operator_id", ViewData("operator_id_value"))%>
<input type="submit" name="button" value="検索" />
<input type="submit" name="button" value="新規登録" /></p>
<% If Model IsNot Nothing Then%>
<table>
    <tr><th>オペレータID</th><th>オペレータ名</th><th>登録日</th><th>無効</th><th>ロック</th><th></th></tr>
    <% For Each item In Model.UserData%>
    <tr>
        <td><%: Html.ActionLink(item.OPERATOR_ID, "EditUser", New With {.id = item.OPERATOR_ID})%></td>
        <td><%: item.OPERATOR_NAME %></td>
        <td><%: item.DATE_CREATED.ToString("yyyy/MM/dd") %></td>
        <td><%: If(item.DISABLED, "無効", "") %></td>
        <td><%: If(item.LOCK, "ロック", "") %></td>
        <td><%: Html.ActionLink("パスワード変更", "PasswordChange", New With {.id = item.OPERATOR_ID})%></td>
    </tr>
    <% Next%>
</table>
<% If Model.HasPrevPage Then%><input type="submit" name="button" value="前頁" /><% End If%>
<% If Model.HasNextPage Then%><input type="submit" name="button" value="次頁" /><% End If%>
<% End If%>
<% End Using%>
</asp:Content>
