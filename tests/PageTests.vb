Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Requests the page that start.sh serves, on the rows that rows.sql puts into MariaDB.
Public Class PageTests

    ''' <summary>
    ''' One shared client serves every test and reuses its sockets instead of opening one per
    ''' request.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient()

    Private Shared Function Page(ByVal query As String) As String
        ' Checks for status 200 before reading the body, so a failing page stops the test here
        ' rather than in later parsing.
        Dim response = Client.GetAsync("http://127.0.0.1:8080/importreceivefromorderdetail.aspx?" & query).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' The table's data rows.
    Private Shared Function Rows(ByVal html As String) As String()
        ' Without Singleline the dot skips newlines, so only rows written on one line match, and
        ' the lazy .*? ends each match at its own first </tr>.
        Return Regex.Matches(html, "<tr> <td.*?</tr>").Select(Function(m) m.Value).ToArray()
    End Function

    ' Open connections of the page's database user, as MariaDB lists them.
    Private Shared Function Connections() As Integer
        ' -N drops the column header, so the output is just the count; the output is read before
        ' WaitForExit so a full pipe cannot block the child.
        Dim mariadb = Process.Start(New ProcessStartInfo("mariadb", "-N -e ""SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE USER='inventory'""") With {.RedirectStandardOutput = True})
        Dim count = CInt(mariadb.StandardOutput.ReadToEnd())
        mariadb.WaitForExit()
        Return count
    End Function

    <Fact>
    Public Sub ListsTheInvoiceLinesJoinedToMaterials()
        Dim rows = PageTests.Rows(Page("tablename=import_receivefromorder&batchnumber=T1&invoiceNumber=TINV-1"))
        Assert.Equal(2, rows.Length)
        Dim known = rows.Single(Function(r) r.Contains(">TM1-EXT<"))
        Assert.Contains("background-color:#fff;"">A &amp; B &lt;Co&gt;<", known)
        Assert.Contains(">1,234.50<", known)
        Assert.Contains(">10.00<", known)
        Assert.Contains(">E<", known)
        Dim unknown = rows.Single(Function(r) r.Contains(">TX9-EXT<"))
        Assert.Contains("background-color:#B60808;color:#fff;"">3.46<", unknown)
        Assert.Contains(">V<", unknown)
    End Sub

    <Fact>
    Public Sub ClosesItsConnectionAfterEachRequest()
        ' A warm-up request, so connections that stay pooled are already counted in before.
        Page("tablename=import_receivefromorder&batchnumber=T1&invoiceNumber=TINV-1")
        Dim before = Connections()
        For i = 1 To 20
            Page("tablename=import_receivefromorder&batchnumber=T1&invoiceNumber=TINV-1")
        Next
        ' If each request left its connection open, the count would climb by up to 20 over before.
        Assert.InRange(Connections(), 0, before)
    End Sub

    <Fact>
    Public Sub ShowsNForAVatTypeOtherThan1Or2()
        Dim row = Rows(Page("tablename=import_receivefromorder&batchnumber=T1&invoiceNumber=TINV-2")).Single()
        Assert.Contains(">N<", row)
    End Sub

    <Fact>
    Public Sub ShowsNoRowsForAnUnknownInvoiceWithAQuote()
        ' The decoded value TINV-1' OR '1'='1 must match no invoice, while the page still renders
        ' its header.
        Dim html = Page("tablename=import_receivefromorder&batchnumber=T1&invoiceNumber=TINV-1%27%20OR%20%271%27%3D%271")
        Assert.Contains(">INVOICE NO.<", html)
        Assert.Empty(Rows(html))
    End Sub

    <Fact>
    Public Sub CleansTheTableName()
        ' The decoded name has a quote, semicolon and space, yet the page must still list TINV-1's
        ' two lines.
        Assert.Equal(2, Rows(Page("tablename=import_receive%27%3B%20fromorder&batchnumber=T1&invoiceNumber=TINV-1")).Length)
    End Sub

End Class
