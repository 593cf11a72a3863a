<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/Site.Master" Inherits="MyInventory._Departments" Title="Departments" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <asp:Table ID="tblTitle" runat="server"><asp:TableRow><asp:TableCell>
        <h2><asp:Label ID="lblTitle" runat="server" /></h2>
    </asp:TableCell></asp:TableRow></asp:Table>
    <asp:Table ID="tblDetail" runat="server"><asp:TableRow><asp:TableCell>
        <asp:Button ID="btnAddNew" runat="server" Text="Add New Department" CausesValidation="false" />
        <asp:Button ID="btnRefresh" runat="server" Text="Refresh" CausesValidation="false" />
    </asp:TableCell></asp:TableRow></asp:Table>
    <p><asp:Label ID="lblMsg" runat="server" ForeColor="Green"><%= strMsg %></asp:Label>
        <asp:Label ID="lblErrorMsg" runat="server" ForeColor="Red"><%= strErrorMsg %></asp:Label></p>
    <asp:Panel ID="pnlForm" runat="server" Visible="false">
        <asp:Table ID="Table1" runat="server">
            <asp:TableRow><asp:TableCell>Name</asp:TableCell><asp:TableCell>
                <asp:TextBox ID="txtDepartmentName" runat="server" MaxLength="50" />
                <asp:RequiredFieldValidator ID="rfvName" runat="server" ControlToValidate="txtDepartmentName" ErrorMessage="The name is required." />
            </asp:TableCell></asp:TableRow>
            <asp:TableRow><asp:TableCell>Short description</asp:TableCell><asp:TableCell>
                <asp:TextBox ID="txtShortDesc" runat="server" MaxLength="255" />
                <asp:RequiredFieldValidator ID="rfvshortdesc" runat="server" ControlToValidate="txtShortDesc" ErrorMessage="The short description is required." />
            </asp:TableCell></asp:TableRow>
            <asp:TableRow><asp:TableCell>Description</asp:TableCell><asp:TableCell>
                <asp:TextBox ID="TxtDescription" runat="server" TextMode="MultiLine" />
                <asp:RequiredFieldValidator ID="rfvdescription" runat="server" ControlToValidate="TxtDescription" ErrorMessage="The description is required." />
            </asp:TableCell></asp:TableRow>
            <asp:TableRow><asp:TableCell>Parent</asp:TableCell><asp:TableCell>
                <asp:TextBox ID="txtParent" runat="server" />
                <asp:RequiredFieldValidator ID="rfvsubof" runat="server" ControlToValidate="txtParent" ErrorMessage="Choose the parent." />
                <asp:DropDownList ID="lstDepartments" runat="server" AutoPostBack="true" OnSelectedIndexChanged="Selection_Change" />
            </asp:TableCell></asp:TableRow>
            <asp:TableRow><asp:TableCell /><asp:TableCell>
                <asp:Button ID="btnSave" runat="server" Text="Save" />
            </asp:TableCell></asp:TableRow>
        </asp:Table>
    </asp:Panel>
        <asp:DataGrid ID="dgDepartments" runat="server" DataKeyField="ID" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true" CellPadding="4">
        <Columns>
            <asp:ButtonColumn ButtonType="PushButton" Text="Edit" CausesValidation="false" />
            <asp:BoundColumn DataField="DepartmentName" HeaderText="Name" SortExpression="DepartmentName" />
            <asp:BoundColumn DataField="shortdesc" HeaderText="Short description" SortExpression="shortdesc" />
            <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="description" />
            <asp:BoundColumn DataField="subof" HeaderText="Parent" SortExpression="subof" />
            <asp:ButtonColumn ButtonType="PushButton" Text="Delete" CausesValidation="false" />
        </Columns>
        <PagerStyle Mode="NumericPages" />
    </asp:DataGrid>
    <input type="hidden" id="htmlHiddenSortExpression" runat="server" />
</asp:Content>
