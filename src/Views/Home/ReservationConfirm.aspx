<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">予約状況</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>予約状況</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>ビル <%: Html.DropDownList("building")%>
予約日付 <%: Html.TextBox("reserve_date", ViewData("reserve_date_value"))%>
<input type="submit" name="button" value="表示" /></p>
<% If Model IsNot Nothing Then%>
<table border="1">
    <tr><th>会議室</th><% For hh = 0 To 23%><th colspan="2"><%: hh %></th><% Next%></tr>
    <% For Each info In Model%>
    <tr>
        <td><% If info.IsReserved Then%><%: Html.ActionLink(info.RoomName, "EditReservation", New With {.id = info.RoomID, .d = info.ReserveDate})%><% Else%><%: info.RoomName %><% End If%></td>
        <% For slot = 0 To 47%>
        <% Dim key = String.Format("{0:00}{1:00}", slot \ 2, (slot Mod 2) * 30)%>
        <td class="slot-<%: key %>"><%: If(info.ReservedState(key) = 1, "■", "") %></td>
        <% Next%>
    </tr>
    <% Next%>
</table>
<% End If%>
<% End Using%>
</asp:Content>
