<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of MeetingRoom.EditBuilding)" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ビルの編集</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ビルの編集</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>ID <%: ViewData("seq_id") %></p>
<p>ビル名 <%: Html.TextBox("building", ViewData("building_value"))%></p>
<p><%: Html.CheckBox("disabled", Model.Disabled)%> 無効</p>
<input type="submit" name="button" value="確認" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
