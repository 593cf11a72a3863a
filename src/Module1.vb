' Reads the ApplicationServices connection string from configuration into one module-wide field
' when the module is first used.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Data.SqlClient
Imports System


Module Module1
    Public SQL_CONNECTION_STRING As String = ConfigurationManager.ConnectionStrings("ApplicationServices").ToString()
End Module
