Imports System.Data
Imports System.Data.OleDb

Partial Class login
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Handles the login form for two kinds of account: Page_Load picks the admin or voter table
    ''' from the posted admin_type, binds the trimmed user name and password, and fills a table
    ''' through the shared command and adapter. One matching row stores the id and name in session
    ''' and redirects; anything else sets mesg_out for the page to show. The constructors build the
    ''' connection, command and adapter, which all share one connection, and the helper methods
    ''' reuse that one command object.
    ''' </summary>
    Protected mesg_out As String
    Dim conn As OleDbConnection
    Dim comm As OleDbCommand
    Dim dr As OleDbDataReader
    Dim da As OleDbDataAdapter
    ''' <summary>
    ''' Server.MapPath resolves voting.mdb relative to the current request, and the Jet OLE DB
    ''' provider opens that file.
    ''' </summary>
    Dim cs As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + Server.MapPath("voting.mdb") + ";"


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sql(2) As String
        Try
            ' OleDb binds ? placeholders by position, so parameters must be added user name first,
            ' then password; the names given to AddWithValue are ignored.
            sql(1) = " SELECT * FROM admin_login WHERE user_name=? AND user_password=? AND deleted=0"
            sql(2) = " SELECT * FROM voter_master WHERE voter_user_name=? AND voter_pin=? AND deleted=0"

            ' Resets the flag on every load, so any visit to this page counts as logged out until
            ' a login succeeds.
            Session("admin_logged_in") = "0"
            If (Request.Form.Item("action") = "login") Then
                If Request.Form.Item("admin_type") = "1" Then
                    Dim temp_dt As New DataTable
                    comm.Parameters.Clear()
                    comm.Parameters.AddWithValue("@p1", Trim(Request.Form.Item("puser")))
                    comm.Parameters.AddWithValue("@p2", Trim(Request.Form.Item("ppass")))
                    db_fill_table(temp_dt, sql(1))
                    ' Exactly one row is required; zero or several matches both give the error
                    ' message.
                    If temp_dt.Rows.Count = 1 Then
                        Session("user_id") = Trim(temp_dt.Rows(0).Item("user_id"))
                        Session("admin_username") = Trim(temp_dt.Rows(0).Item("user_name"))
                        Session("admin_logged_in") = 1
                        Response.Redirect("default.aspx")
                    Else
                        mesg_out = "Invalid User name or password."
                    End If
                ElseIf Request.Form.Item("admin_type") = "2" Then
                    Dim temp_dt As New DataTable
                    comm.Parameters.Clear()
                    comm.Parameters.AddWithValue("@p1", Trim(Request.Form.Item("puser")))
                    comm.Parameters.AddWithValue("@p2", Trim(Request.Form.Item("ppass")))
                    db_fill_table(temp_dt, sql(2))
                    If temp_dt.Rows.Count = 1 Then
                        Session("user_id") = Trim(temp_dt.Rows(0).Item("voter_id"))
                        Session("admin_username") = Trim(temp_dt.Rows(0).Item("voter_name"))
                        Session("admin_logged_in") = 1
                        Response.Redirect("users_vote.aspx")
                    Else
                        mesg_out = "Invalid User name or password."
                    End If
                End If


            End If

            ' A string compared with Nothing is treated as "", so an empty msg value shows no
            ' message. Any non-empty value does, and it replaces an invalid-login message from the
            ' same request.
            If Request.QueryString.Item("msg") <> Nothing Then

                mesg_out = "Logout successfully."
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub New()
        initialise()
    End Sub

    Public Sub New(ByVal connstring As String)
        ' Field initializers run before this body, so cs is overwritten before initialise builds
        ' the connection.
        cs = connstring
        initialise()
    End Sub

    Private Sub initialise()
        conn = New OleDbConnection(cs)
        comm = New OleDbCommand("", conn)
        da = New OleDbDataAdapter("", conn)
    End Sub

    Public Sub openconn()
        If conn.State <> ConnectionState.Open Then
            conn.Open()
        End If
    End Sub

    ''' <summary>
    ''' Closes the reader before the connection, and checks state first, so calling it twice is
    ''' harmless.
    ''' </summary>
    Public Sub closeconn()
        If Not dr Is Nothing Then
            If Not dr.IsClosed Then
                dr.Close()
            End If
        End If
        If conn.State <> ConnectionState.Closed Then
            conn.Close()
        End If
    End Sub

    Public Function db_exec(ByVal query As String) As Integer
        Try
            openconn()
            comm.CommandText = query
            db_exec = comm.ExecuteNonQuery()
            ' The Finally block calls closeconn again, which is a no-op here.
            closeconn()
        Catch ex As Exception
            Throw
        Finally
            closeconn()
        End Try
    End Function
    Public Function db_exec_scalar(ByVal query As String) As Object
        Try
            openconn()
            comm.CommandText = query
            db_exec_scalar = comm.ExecuteScalar()
            closeconn()
        Catch ex As Exception
            Throw
        Finally
            closeconn()
        End Try
    End Function
    ''' <summary>
    ''' Leaves the connection open and the reader in dr, so the caller must call closeconn when
    ''' done.
    ''' </summary>
    Public Sub db_exec_reader(ByVal query As String)
        Try
            openconn()
            comm.CommandText = query
            dr = comm.ExecuteReader()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub db_fill_table(ByRef dt As DataTable, ByVal query As String)
        Try
            comm.CommandText = query
            ' Fill uses comm with whatever parameters it currently holds, and opens and closes the
            ' connection itself if it is closed.
            da.SelectCommand = comm
            da.Fill(dt)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
