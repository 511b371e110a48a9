' Declares only the handler signature for paging events, taking a sender and PagingEventArgs.
Imports System.Web.UI
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web

Public Delegate Sub PagingEventHandler(ByVal sender As Object, ByVal e As PagingEventArgs)
