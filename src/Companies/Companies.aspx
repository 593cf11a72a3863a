<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/Site.Master" Inherits="MyInventory._Companies" Title="Companies" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Choose your company</h2>
    <asp:DropDownList ID="lstCompanies" runat="server" DataTextField="CompanyName" DataValueField="ID" />
    <asp:Button ID="btnChoose" runat="server" Text="Choose" />
    <p style="color: red"><%= strErrorMsg %></p>
</asp:Content>
