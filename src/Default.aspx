<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/Site.Master" Inherits="MyInventory._Default" Title="Home" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <asp:LoginView ID="HeadLoginView" runat="server">
        <AnonymousTemplate>
            <asp:Login ID="LoginUser" runat="server" OnAuthenticate="LoginUser_Authenticate" />
        </AnonymousTemplate>
        <LoggedInTemplate>
            <p>Welcome to MyInventory. Keep your company's categories and departments from the menu.</p>
        </LoggedInTemplate>
    </asp:LoginView>
</asp:Content>
