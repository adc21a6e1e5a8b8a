' Stand-in for the maker's SkClasses logging library (SkClasses.Common.SkLog.SKFileLog):
' appends one line a call (time, type, id, message) to SkLog.txt beside the application.
Imports System.Diagnostics
Imports System.IO

Namespace SkClasses.Common.SkLog
    Public Class SKFileLog
        Public Shared ReadOnly FilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SkLog.txt")

        Public Sub Append(ByVal message As String, ByVal type As EventLogEntryType, Optional ByVal eventId As Integer = 0)
            SyncLock FilePath
                File.AppendAllText(FilePath, String.Join(vbTab, Now.ToString("yyyy/MM/dd HH:mm:ss"), type.ToString(), eventId.ToString(), message) & Environment.NewLine)
            End SyncLock
        End Sub
    End Class
End Namespace
