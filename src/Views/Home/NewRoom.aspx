<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of MeetingRoom.NewRoom)" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">会議室の新規登録</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>会議室の新規登録</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>会議室名 <%: Html.TextBox("room", ViewData("room_value"))%></p>
<p>コメント <%: Html.TextBox("comment", ViewData("comment_value"))%></p>
<p>ビル <%: Html.DropDownList("building")%></p>
<p>予約可能時間帯 <%: Html.DropDownList("start_time")%> - <%: Html.DropDownList("end_time")%></p>
<p><%: Html.CheckBox("disabled", Model.Disabled)%> 無効</p>
<input type="submit" name="button" value="確認" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
