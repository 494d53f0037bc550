<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of IEnumerable(Of MeetingRoom.Room))" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">会議室一覧</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>会議室一覧</h2>
<% Using Html.BeginForm()%>
<p>ビル <%: Html.DropDownList("building")%></p>
<input type="submit" name="button" value="検索" />
<input type="submit" name="button" value="新規登録" />
<% If Model IsNot Nothing Then%>
<table>
    <tr><th>ID</th><th>会議室名</th><th>コメント</th><th>予約可能時間帯</th><th>無効</th></tr>
    <% For Each item In Model%>
    <tr>
        <td><%: item.SEQ_ID %></td>
        <td><%: Html.ActionLink(item.ROOM_NAME, "EditRoom", New With {.id = item.SEQ_ID})%></td>
        <td><%: item.COMMENT %></td>
        <td><%: item.START_TIME.Insert(2, ":") %>-<%: item.END_TIME.Insert(2, ":") %></td>
        <td><%: If(item.DISABLED, "無効", "") %></td>
    </tr>
    <% Next%>
</table>
<% End If%>
<% End Using%>
</asp:Content>
