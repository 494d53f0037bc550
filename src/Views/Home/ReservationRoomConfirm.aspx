<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">会議室予約確認</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>会議室予約確認</h2>
<% Using Html.BeginForm()%>
<p>ビル <%: ViewData("building") %></p>
<p>会議室 <%: ViewData("room") %></p>
<p>予約者 <%: ViewData("person") %></p>
<p>予約日付 <%: ViewData("reserve_date") %></p>
<p>予約時間 <%: ViewData("reserve_time_start") %>-<%: ViewData("reserve_time_end") %></p>
<input type="submit" name="button" value="保存" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
