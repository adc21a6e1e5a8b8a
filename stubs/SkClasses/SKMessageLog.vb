' Stand-in for the maker's SkClasses logging library (SkClasses.Common.SkLog.SKMessageLog):
' shows the message in a message box, its icon from the entry type.
Imports System.Diagnostics
Imports System.Windows.Forms

Namespace SkClasses.Common.SkLog
    Public Class SKMessageLog
        Public Sub Show(ByVal message As String, ByVal type As EventLogEntryType, Optional ByVal eventId As Integer = 0)
            Dim icon As MessageBoxIcon = MessageBoxIcon.Information
            If type = EventLogEntryType.Error Then icon = MessageBoxIcon.Error
            If type = EventLogEntryType.Warning Then icon = MessageBoxIcon.Warning
            MessageBox.Show(message, type.ToString() & " " & eventId.ToString(), MessageBoxButtons.OK, icon)
        End Sub
    End Class
End Namespace
