' Appends timestamped text entries to the log file named at construction. Each Log call opens the
' file, writes, and closes it, so no handle stays open between calls, and any exception is
' swallowed.
Imports System.IO

Public Class EventLog
    Private _strLogFile As String

    Public Sub New(ByVal strLogFile As String)
        _strLogFile = strLogFile
    End Sub

    Public Sub Log(ByVal strDescription As String)
        ' Each entry is the current date and time, two spaces, the text, then two CRLFs, which
        ' leaves a blank line between entries.
        Dim strContents As String = Date.Now().ToString() + "  " + strDescription + vbCrLf + vbCrLf
        Dim objStream As FileStream = Nothing
        Dim objWriter As StreamWriter = Nothing
        Try
            objStream = File.Open(_strLogFile, FileMode.Append)
            objWriter = New StreamWriter(objStream)
            objWriter.Write(strContents)
        Catch ex As Exception
        Finally
            If Not (objWriter Is Nothing) Then
                objWriter.Close()
            End If
            If Not (objStream Is Nothing) Then
                objStream.Close()
            End If
        End Try
    End Sub

End Class
