<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">予約の取消</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>予約の取消</h2>
<% Using Html.BeginForm()%>
<table>
    <tr><th>ビル</th><th>会議室</th><th>予約者</th><th>予約日付</th><th>予約時間</th><th></th></tr>
    <% For Each item In Model%>
    <tr>
        <td><%: item.t2.BUILDING_NAME %></td>
        <td><%: item.t3.ROOM_NAME %></td>
        <td><%: item.t.RESERVE_PERSON %></td>
        <td><%: item.t.RESERVE_DATE %></td>
        <td><%: item.t.RESERVE_START_TIME.Insert(2, ":") %>-<%: item.t.RESERVE_END_TIME.Insert(2, ":") %></td>
        <td><input type="submit" name="remove<%: item.t.SEQ_ID %>" value="取消" /></td>
    </tr>
    <% Next%>
</table>
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
