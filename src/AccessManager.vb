Imports SkClasses.Common.SkLog

''' <summary>
''' Base of the DAO-style back ends (OLEAccess, SQLAccess): the three logs they write to, and
''' the OpenDatabase each of them overrides.
''' </summary>
Public MustInherit Class AccessManager
    Protected _myEventlog As SKEventLog
    Protected _myFilelog As SKFileLog
    Protected _myMessagelog As SKMessageLog

    Public Sub New()
        _myEventlog = New SKEventLog
        _myFilelog = New SKFileLog
        _myMessagelog = New SKMessageLog
    End Sub

    Public MustOverride Function OpenDatabase(ByVal intDatabase As Integer, ByVal intWorkspace As Integer, ByVal strDatabase As String, ByVal objOptions As Object, ByVal objReadOnly As Object, ByVal strDatabasePassword As String, ByVal strWorkspace As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean
End Class
