<%@ Application Language="C#" Inherits="MyInventory.Global_asax" %>
