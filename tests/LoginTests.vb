''' <summary>
''' xUnit tests that drive the login page over HTTP through one shared Site fixture, which serves a
''' copy of the site on its own database. Site.Fetch returns the Location header, a line break, then
''' the body. A redirecting answer therefore starts with the target path, and an answer that stays
''' on the page starts with the line break. The database is shared by every test in the class, so
''' the row that DataCallsOfOtherPages inserts stays there for the others.
''' </summary>
Public Class LoginTests
    Implements IClassFixture(Of Site)

    <Fact>
    Public Sub PageShowsHeaderAndForm()
        Dim page = Site.Fetch("login.aspx")
        Assert.Contains("<h1>Online Voting</h1>", page)
        Assert.Contains("name=""action"" value=""login""", page)
        Assert.Contains("name=""puser""", page)
        Assert.Contains("type=""password"" name=""ppass""", page)
        ' Checks for the choice with value 2, the admin_type that VoterGoesOnToVote posts.
        Assert.Contains("<option value=""2"">", page)
    End Sub

    <Fact>
    Public Sub LogoutNotice()
        Assert.Contains("Logout successfully.", Site.Fetch("login.aspx?msg=1"))
    End Sub

    <Fact>
    Public Sub AdminGoesOnToDefault()
        ' Redirects are not followed, so a successful login shows up as its target path at the
        ' very start of Fetch's result.
        Assert.StartsWith("/default.aspx" & vbLf, Site.Fetch("login.aspx", "action=login&admin_type=1&puser=admin&ppass=secret"))
    End Sub

    <Fact>
    Public Sub VoterGoesOnToVote()
        Assert.StartsWith("/users_vote.aspx" & vbLf, Site.Fetch("login.aspx", "action=login&admin_type=2&puser=ann&ppass=1234"))
    End Sub

    <Fact>
    Public Sub RefusalsStayWithMessage()
        ' Each form changes the admin login that succeeds: a wrong password, another user name,
        ' the voter's credentials under admin_type 1, and empty fields.
        For Each form In {"admin_type=1&puser=admin&ppass=wrong", "admin_type=1&puser=gone&ppass=secret",
                          "admin_type=1&puser=ann&ppass=1234", "admin_type=2&puser=&ppass="}
            Dim page = Site.Fetch("login.aspx", "action=login&" & form)
            ' A refusal sends no Location header, so the body follows the empty first line.
            Assert.StartsWith(vbLf, page)
            Assert.Contains("Invalid User name or password.", page)
        Next
    End Sub

    <Fact>
    Public Sub DataCallsOfOtherPages()
        ' Writes a page into the served copy that calls login's data methods directly; the reader,
        ' closeconn and openconn calls only have to run without an error, since nothing of theirs
        ' is written.
        File.WriteAllText(Path.Combine(Site.Root, "calls.aspx"), "<%@ Page Language=""VB"" %><%
Dim db As New login()
Dim dt As New System.Data.DataTable()
Response.Write(db.db_exec(""INSERT INTO voter_master (voter_name, deleted) VALUES ('page', 1)"") & "","")
Response.Write(db.db_exec_scalar(""SELECT voter_name FROM voter_master WHERE deleted = 1"") & "","")
db.db_fill_table(dt, ""SELECT * FROM voter_master"")
db.db_exec_reader(""SELECT * FROM voter_master"")
db.closeconn()
db.openconn()
Response.Write(dt.Rows.Count)
%>")
        ' 1 is the insert's affected-row count, page is the name read back, and 2 is the row count
        ' of voter_master after the insert.
        Assert.EndsWith(vbLf & "1,page,2", Site.Fetch("calls.aspx"))
    End Sub
End Class
