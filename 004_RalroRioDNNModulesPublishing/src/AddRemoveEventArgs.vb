Imports System.Web.UI
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
''' <summary>
''' Same sender-plus-arguments event shape; handlers read the add or remove details from
''' AddRemoveEventArgs.
''' </summary>
Public Delegate Sub AddRemoveEventHandler(ByVal sender As Object, ByVal e As AddRemoveEventArgs)

''' <summary>The item a dual list moved: its value and text, the article and whether it was added.</summary>
Public Class AddRemoveEventArgs
    Inherits EventArgs
    Public Property Value As String
    Public Property Text As String
    Public Property ArticleID As Integer
    Public Property Added As Boolean
End Class
