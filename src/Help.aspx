<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/Site.Master" Inherits="MyInventory.Help" Title="Help" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Help</h2>
    <p>Sign in on the home page. Your company's name then stands in the title.</p>
    <p><b>Categories</b> and <b>Departments</b> list those of your company. Click a column heading to
        sort, the page numbers to page, and Refresh to read the list again. "Add New" opens the form:
        fill in every field, choose the parent in the list (Root for none) and Save. "Edit" loads a
        row into the form to change it, and "Delete" removes it. A category can carry an image:
        choose the file and Upload it before you Save.</p>
</asp:Content>
