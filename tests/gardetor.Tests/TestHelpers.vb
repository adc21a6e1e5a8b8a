Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Closes every window the library opens (its message boxes block under Xvfb) for the whole test
''' run, keeping their texts (a message box keeps its message in a private field).
''' </summary>
Public NotInheritable Class MessageBoxCloser
    Public Shared ReadOnly Texts As New List(Of String)

    Public Sub New()
        Dim thread As New Thread(AddressOf CloseForms) With {.IsBackground = True}
        thread.Start()
    End Sub

    Private Sub CloseForms()
        Do
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                Try
                    form.Invoke(Sub()
                                    SyncLock Texts
                                        Texts.Add(String.Join(" ", form.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(form))))
                                    End SyncLock
                                    form.Close()
                                End Sub)
                Catch ex As InvalidOperationException
                End Try
            Next
            Thread.Sleep(50)
        Loop
    End Sub
End Class

Public Module TestData
    Private _closer As MessageBoxCloser

    ''' <summary>Starts the one closer of the run, before a test's library code can show a message box.</summary>
    Public Sub CloseMessageBoxes()
        SyncLock MessageBoxCloser.Texts
            If _closer Is Nothing Then _closer = New MessageBoxCloser
        End SyncLock
    End Sub

    ''' <summary>A new empty folder for one test's files.</summary>
    Public Function NewFolder() As String
        Dim strPath As String = Path.Combine(Path.GetTempPath(), "gardetor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strPath)
        Return strPath
    End Function

    ''' <summary>Makes a Jet database (SQLite under the stand-in) at the path and runs the statements in it.</summary>
    Public Function MakeDatabase(ByVal strPath As String, ByVal ParamArray statements As String()) As String
        Using cn As New SqliteConnection("Data Source=" & strPath)
            cn.Open()
            For Each strSQL As String In statements
                Using cmd As New SqliteCommand(strSQL, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return strPath
    End Function

    Public Function QueryScalar(ByVal strPath As String, ByVal strSQL As String) As Object
        Using cn As New SqliteConnection("Data Source=" & strPath)
            cn.Open()
            Using cmd As New SqliteCommand(strSQL, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Whether the event log holds an entry with this id whose message holds the text.</summary>
    Public Function EventLogged(ByVal intEventId As Integer, ByVal strMessage As String) As Boolean
        Using log As New EventLog("Application")
            Return log.Entries.Cast(Of EventLogEntry)().Any(Function(e) e.InstanceId = intEventId AndAlso e.Message.Contains(strMessage))
        End Using
    End Function

    ''' <summary>The error is in the event log, in the file log and in a message box, under its event id.</summary>
    Public Sub AssertLoggedThreeWays(ByVal ex As Exception, ByVal intEventId As Integer)
        Assert.True(EventLogged(intEventId, ex.Message))
        Assert.Contains(vbTab & "Warning" & vbTab & intEventId & vbTab & ex.Message, FileLogText())
        Assert.Contains(MessageBoxCloser.Texts, Function(text) text.Contains(ex.Message))
    End Sub

    Public Function FileLogText() As String
        Dim strPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SkLog.txt")
        Return If(File.Exists(strPath), File.ReadAllText(strPath), "")
    End Function

    ''' <summary>Runs the action with en-GB's day-first dates as the culture, then puts the culture back.</summary>
    Public Sub WithDayFirstDates(ByVal action As Action)
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        CultureInfo.CurrentCulture = New CultureInfo("en-GB")
        Try
            action()
        Finally
            CultureInfo.CurrentCulture = culture
        End Try
    End Sub
End Module
