<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of IEnumerable(Of MeetingRoom.Building))" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ビル一覧</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ビル一覧</h2>
<% Using Html.BeginForm()%>
<input type="submit" name="button" value="検索" />
<input type="submit" name="button" value="新規登録" />
<% If Model IsNot Nothing Then%>
<table>
    <tr><th>ID</th><th>ビル名</th><th>無効</th></tr>
    <% For Each item In Model%>
    <tr>
        <td><%: item.SEQ_ID %></td>
        <td><%: Html.ActionLink(item.BUILDING_NAME, "EditBuilding", New With {.id = item.SEQ_ID})%></td>
        <td><%: If(item.DISABLED, "無効", "") %></td>
    </tr>
    <% Next%>
</table>
<% End If%>
<% End Using%>
</asp:Content>
