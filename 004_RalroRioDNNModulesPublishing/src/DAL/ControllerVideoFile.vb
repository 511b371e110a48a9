' Stores and reads the file records of a video, keyed by VideoID, through the DataProvider
' singleton, and maps rows to InfoVideoFile with CBO. Add and update send the same thirteen file
' and hosting fields, and update also sends FileID first. Deletion removes all the files of a
' video at once.
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports Microsoft.ApplicationBlocks.Data
Imports System.collections.Generic
Namespace DAL
Public Class ControllerVideoFile

    Public Function AddVideoFile(ByVal objVideoFile As InfoVideoFile) As Integer
        Return DataProvider.Instance().AddVideoFile(objVideoFile.VideoID, objVideoFile.Path, objVideoFile.Filename, objVideoFile.FullFilename, objVideoFile.HostedLocally, objVideoFile.EmbedCode, objVideoFile.HostedElsewhere, objVideoFile.ExternalUrl, objVideoFile.AmazonBucket, objVideoFile.AmazonFileName, objVideoFile.HostedAmazon, objVideoFile.HostedOtherServer, objVideoFile.QualityType)
    End Function

    ''' <summary>
    ''' Maps only the first row, so when one video has several files the others are dropped. Use
    ''' GetAllVideoFilesByVideoID to get all of them.
    ''' </summary>
    Public Function GetVideoFileByVideoID(ByVal VideoID As Integer) As InfoVideoFile
        Return CBO.FillObject(Of InfoVideoFile)(DataProvider.Instance().GetVideoFileByVideoID(VideoID))
    End Function

    Public Function GetAllVideoFilesByVideoID(ByVal VideoID As Integer) As List(Of InfoVideoFile)
        Return CBO.FillCollection(Of InfoVideoFile)(DataProvider.Instance().GetAllVideoFilesByVideoID(VideoID))
    End Function

    Public Sub UpdateVideoFile(ByVal objVideoFile As InfoVideoFile)
        DataProvider.Instance().UpdateVideoFile(objVideoFile.FileID, objVideoFile.VideoID, objVideoFile.Path, objVideoFile.Filename, objVideoFile.FullFilename, objVideoFile.HostedLocally, objVideoFile.EmbedCode, objVideoFile.HostedElsewhere, objVideoFile.ExternalUrl, objVideoFile.AmazonBucket, objVideoFile.AmazonFileName, objVideoFile.HostedAmazon, objVideoFile.HostedOtherServer, objVideoFile.QualityType)
    End Sub

    Public Sub DeleteVideoFilesByVideoID(ByVal VideoID As Integer)
        DataProvider.Instance().DeleteVideoFilesByVideoID(VideoID)
    End Sub

End Class
End Namespace
