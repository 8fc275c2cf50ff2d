Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite
Imports Xunit

' The site started with start.sh, as the README starts it, on a fresh database; stopped after the tests.
Public Class Site
    Implements IDisposable

    Private Const Port As Integer = 18080
    Private ReadOnly database As String = Path.Combine(Path.GetTempPath(), "dynamicmenu-tests-" & Environment.ProcessId & ".db")
    Private ReadOnly host As Process

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        While Not File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim start As New ProcessStartInfo("bash", Path.Combine(root, "start.sh"))
        start.Environment("PORT") = Port.ToString()
        start.Environment("DB") = database
        host = Process.Start(start)
        Using client As New HttpClient
            For attempt As Integer = 1 To 180
                Try
                    If client.GetAsync(Url("english.aspx")).Result.IsSuccessStatusCode Then Exit Sub
                Catch ex As AggregateException
                End Try
                Thread.Sleep(1000)
            Next
        End Using
        Throw New TimeoutException("the site did not start")
    End Sub

    Public Shared Function Url(page As String) As String
        Return "http://127.0.0.1:" & Port & "/" & page
    End Function

    Public Function Sql(statement As String) As List(Of String)
        Dim rows As New List(Of String)
        Using db As New SqliteConnection("Data Source=" & database), command = db.CreateCommand()
            db.Open()
            command.CommandText = statement
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    rows.Add(String.Join("|", values))
                End While
            End Using
        End Using
        Return rows
    End Function

    ' Two top-level items: Home, and About with the child Team, its child Alice, and the hidden child Old.
    Public Sub AddMenu()
        Sql("insert into menu values (1, '0.0', 'Home', 0, 'home.aspx?a=1&b=2', null), (2, '0.1', 'About', 0, 'about.aspx', null), " &
            "(3, '0.1.0', 'Team', 2, 'team.aspx', null), (4, '0.1.0.0', 'Alice', 3, 'alice.aspx?a=1&b=2', null), (5, '0.1.1', 'Old', 2, 'old.aspx', 'false')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Kill(True)
        host.WaitForExit()
        File.Delete(database)
    End Sub
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

' One visitor of menuadmin.aspx, with its session cookie and the page's last answer.
Public Class Browser
    Private ReadOnly client As New HttpClient
    Public Html As String

    Public Sub New()
        Html = client.GetStringAsync(Site.Url("menuadmin.aspx")).Result
    End Sub

    ' Posts the page back with its hidden fields and the given name, value pairs.
    Public Sub Post(ParamArray fields As String())
        Dim form As New Dictionary(Of String, String)
        For Each field As Match In Regex.Matches(Html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim response As HttpResponseMessage = client.PostAsync(Site.Url("menuadmin.aspx"), New FormUrlEncodedContent(form)).Result
        Html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, Html)
    End Sub

    ' Follows a node's postback link.
    Public Sub SelectNode(index As String)
        Post("__EVENTTARGET", "TreeView1", "__EVENTARGUMENT", index)
    End Sub

    Public Function Message() As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "<span id=""msg2"">(.*?)</span>").Groups(1).Value)
    End Function

    ' The tree's nesting and texts, without the links.
    Public Function Tree() As String
        Return Regex.Replace(Regex.Match(Html, "<ul>.*</ul>").Value, "<a [^>]*>|</a>", "")
    End Function
End Class
