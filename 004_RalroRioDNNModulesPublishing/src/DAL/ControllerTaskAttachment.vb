' Lists the attachments of a task through CBO and stores a new attachment by sending its
' InfoTaskAttachment fields to the DataProvider singleton.
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Namespace DAL
Public Class ControllerTaskAttachment
    Public Function GetTaskAttachmentsByTaskID(ByVal TaskID As Integer) As List(Of InfoTaskAttachment)
        Return CBO.FillCollection(Of InfoTaskAttachment)(DataProvider.Instance().GetTaskAttachmentsByTaskID(TaskID))
    End Function

    ''' <summary>
    ''' This is a Sub, so the caller gets no ID back. TaskID and the five file fields are the only
    ''' values sent.
    ''' </summary>
    Public Sub AddTaskAttachment(ByVal objInfoTaskAttachment_ As InfoTaskAttachment)
        DataProvider.Instance.AddInfoTaskAttachment_(objInfoTaskAttachment_.TaskID, objInfoTaskAttachment_.Path, objInfoTaskAttachment_.Name, objInfoTaskAttachment_.Extension, objInfoTaskAttachment_.Icon, objInfoTaskAttachment_.Description)
    End Sub

End Class
End Namespace
