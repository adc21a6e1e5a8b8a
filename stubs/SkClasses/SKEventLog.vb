' Stand-in for the maker's SkClasses logging library (SkClasses.Common.SkLog.SKEventLog):
' writes each entry to the system event log (Mono keeps it on disk under MONO_EVENTLOG_TYPE).
Imports System.Diagnostics

Namespace SkClasses.Common.SkLog
    Public Class SKEventLog
        Public Const Source As String = "SkClasses"

        Public Sub WriteEntry(ByVal message As String, ByVal type As EventLogEntryType, Optional ByVal eventId As Integer = 0)
            EventLog.WriteEntry(Source, message, type, eventId)
        End Sub
    End Class
End Namespace
