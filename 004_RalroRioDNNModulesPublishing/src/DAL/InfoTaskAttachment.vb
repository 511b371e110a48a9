' Auto-property record of one file attached to a task: path, name, extension, icon and
' description, keyed by AttachmentID and TaskID.
Imports System
Imports System.Web

Namespace DAL
Public Class InfoTaskAttachment

    Public Property AttachmentID() As Integer
    Public Property TaskID() As Integer
    Public Property Path() As String
    Public Property Name() As String
    Public Property Extension() As String
    Public Property Icon() As String
    Public Property Description() As String

End Class
End Namespace
