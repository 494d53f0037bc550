Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySqlConnector

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One browser on the running site (test.sh starts it): cookies are kept, forms are posted as
''' name/value pairs and redirects are followed.
''' </summary>
Public Class Site
    Public Const BaseUrl As String = "http://127.0.0.1:8080"
    Private ReadOnly Client As HttpClient
    Public Property Path As String

    Public Sub New()
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    End Sub

    Public Function Open(url As String) As String
        Return Read(Client.GetAsync(url).Result)
    End Function

    ''' <summary>Posts the fields given as name, value, name, value, ...</summary>
    Public Function Post(url As String, ParamArray fields As String()) As String
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For i = 0 To fields.Length - 1 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return Read(Client.PostAsync(url, New FormUrlEncodedContent(pairs)).Result)
    End Function

    Private Function Read(response As HttpResponseMessage) As String
        Path = response.RequestMessage.RequestUri.PathAndQuery
        Return WebUtility.HtmlDecode(response.Content.ReadAsStringAsync().Result)
    End Function

    ''' <summary>Runs SQL straight on the site's MariaDB database, for rows a test sets up.</summary>
    Public Shared Sub Sql(statement As String, ParamArray values As Object())
        Using db As New MySqlConnection("Server=127.0.0.1;Port=3307;User ID=meetingroom;Password=Mr2026db;Database=MeetingRoom")
            db.Open()
            Using cmd As New MySqlCommand(statement, db)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>A name no other test run has used, at most 10 letters and digits.</summary>
    Public Shared Function Unique(prefix As String) As String
        Return prefix & (DateTime.Now.Ticks Mod 100000000).ToString()
    End Function
End Class
