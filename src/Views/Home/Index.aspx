<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ポータル</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ポータル</h2>
<ul>
    <li><%: Html.ActionLink("会議室予約", "ReservationRoom", "Home")%></li>
    <li><%: Html.ActionLink("予約状況", "ReservationConfirm", "Home")%></li>
    <li><%: Html.ActionLink("ビル・会議室メンテナンス", "EditMeetingRoom", "Home")%></li>
    <li><%: Html.ActionLink("ユーザメンテナンス", "UserManager", "User")%></li>
    <li><%: Html.ActionLink("ログオン", "LogOn", "Account")%></li>
    <li><%: Html.ActionLink("ログオフ", "LogOff", "Account")%></li>
    <li><%: Html.ActionLink("パスワード変更", "PasswordChange", "Account")%></li>
    <li><%: Html.ActionLink("バージョン情報", "About", "Home")%></li>
</ul>
</asp:Content>
