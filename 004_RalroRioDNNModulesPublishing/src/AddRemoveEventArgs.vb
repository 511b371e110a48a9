Imports System.Web.UI
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
''' <summary>
''' Same sender-plus-arguments event shape; handlers read the add or remove details from
''' AddRemoveEventArgs.
''' </summary>
Public Delegate Sub AddRemoveEventHandler(ByVal sender As Object, ByVal e As AddRemoveEventArgs)
