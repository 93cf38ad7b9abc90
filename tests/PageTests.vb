Imports System.Net.Http
Imports MySqlConnector
Imports Xunit

' The page over HTTP, as start.sh serves it.
Public Class PageTests
    ''' <summary>
    ''' One shared client serves all tests, and Page blocks on Result, so each request finishes
    ''' before the next line runs.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient

    Private Shared Function Page(query As String) As String
        Return Client.GetStringAsync("http://127.0.0.1:8080/track_QNo.aspx" & query).Result
    End Function

    <Fact>
    Public Sub MissingOrEmptyIdIsInvalid()
        Assert.Contains("Label1"">Invalid Verify ID.<", Page(""))
        Assert.Contains("Label1"">Invalid Verify ID.<", Page("?verifyid="))
    End Sub

    <Fact>
    Public Sub RequestIsVerifiedThenVerifiedBefore()
        ' The trailing ampersand makes the ID need escaping: the URL carries it percent-encoded,
        ' and the expected text has it HTML-encoded as &amp;.
        Dim id = Guid.NewGuid().ToString() & "&"
        ' The row is inserted straight into MariaDB over the Unix socket, so the page finds the ID
        ' on its first request.
        Using db As New MySqlConnection("Server=/run/mysqld/mysqld.sock;Protocol=Unix;User ID=root;Database=PABAPP")
            db.Open()
            Dim insert As New MySqlCommand("INSERT INTO APPS_REGISTER (VERIFYID) VALUES (@id)", db)
            insert.Parameters.AddWithValue("@id", id)
            insert.ExecuteNonQuery()
        End Using
        Dim link = "?verifyid=" & Uri.EscapeDataString(id), number = "number is " & id.Replace("&", "&amp;") & "<"
        ' Two requests for the same ID in turn: both must show the number, and only the first may
        ' contain REFRESH.
        Dim first = Page(link), again = Page(link)
        Assert.Contains(number, first)
        Assert.Contains("REFRESH", first)
        Assert.Contains(number, again)
        Assert.DoesNotContain("REFRESH", again)
    End Sub

    <Fact>
    Public Sub UnknownIdIsNotSuccessful()
        ' A fresh GUID that was never inserted, so no row can match it.
        Assert.Contains("Request is not successful.", Page("?verifyid=" & Guid.NewGuid().ToString()))
    End Sub
End Class
