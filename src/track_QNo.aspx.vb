' Takes a verify ID from the query string, passes it to a stored procedure and picks the
' confirmation or failure text shown in three labels from the procedure's output flag. The
' database is reached only when a non-empty ID is given.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration

Partial Public Class track_QNo
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim VerifyID As String = String.Empty
        Dim RVVerifyID As String
        Dim Result As String

        If Request.QueryString("verifyid") IsNot Nothing Then
            VerifyID = Request.QueryString("verifyid")
        End If


        ' A missing or empty verifyid leads to the "Invalid Verify ID." message without touching
        ' the database.
        If VerifyID <> "" Then

            Dim dt As DataTable = New DataTable
            Dim cmd As SqlCommand = New SqlCommand
            Dim sqlcon As SqlConnection = New SqlConnection

            sqlcon.ConnectionString = ConfigurationManager.ConnectionStrings("PABAPP").ToString
            sqlcon.Open()

            With cmd
                .Connection = sqlcon
                .CommandText = "PSP_APPS_REGISTER_RECV_VERIFY_CLINIC"
                .CommandType = CommandType.StoredProcedure
                ' A timeout of zero lets the procedure run with no time limit.
                .CommandTimeout = 0

                .Parameters.Clear()


                .Parameters.Add(New SqlClient.SqlParameter("@PVERIFYID", VerifyID)).Direction = ParameterDirection.Input

                ' The procedure returns its status flag here, as up to 100 characters.
                .Parameters.Add(New SqlClient.SqlParameter("@ReturnID", SqlDbType.VarChar, 100)).Direction = ParameterDirection.Output

                Try
                    ' Output parameter values are read further down, only after Load has consumed
                    ' the reader.
                    dt.Load(.ExecuteReader())
                Finally
                    ' The parameter values stay readable after disposal, because the Parameters
                    ' collection is still held by cmd.
                    .Dispose()
                    sqlcon.Dispose()
                End Try


            End With

            Result = "" : RVVerifyID = ""
            ' If the procedure returns no rows, Result stays empty and the failure message is
            ' shown.
            If dt.Rows.Count > 0 Then
                Result = cmd.Parameters("@ReturnID").Value.ToString
                ' This is an input parameter, so it gives back the same ID that was sent.
                RVVerifyID = cmd.Parameters("@PVERIFYID").Value.ToString
            End If
            dt.Dispose()

            ' "Y" adds the refresh instruction in Label2. "D" shows the same success text without
            ' it. Any other flag counts as a failure.
            If Result = "Y" Then
                ' The ID comes from the query string, so it is HTML-encoded before display.
                Label1.Text = "You have successfully complete your Clinic Verification Request for DORRERIA. Your number is " + Server.HtmlEncode(RVVerifyID)

                Label2.Text = "Please click on REFRESH button, which located at top right corner in DORRERIA mobile application to resume your access."
                Label3.Text = "This message is generate by DORRERIA Mobile Application system, should you have any questions, please call or email to BRIRENEX (A Tan : 012-5550101, B Lee : 012-5550102, C Wong : 012-5550103)."
            ElseIf Result = "D" Then
                Label1.Text = "You have successfully complete your Clinic Verification Request for DORRERIA. Your number is " + Server.HtmlEncode(RVVerifyID)

                Label3.Text = "This message is generate by DORRERIA Mobile Application system, should you have any questions, please call or email to BRIRENEX (A Tan : 012-5550101, B Lee : 012-5550102, C Wong : 012-5550103)."
            Else
                Label1.Text = "Clinic Verification Request is not successful. Please re-submit your Clinic Verification Request."
                Label3.Text = "This message is generate by DORRERIA Mobile Application system, should you have any questions, please call or email to BRIRENEX (A Tan : 012-5550101, B Lee : 012-5550102, C Wong : 012-5550103)."
            End If

        Else

            Label1.Text = "Invalid Verify ID."

        End If

    End Sub


End Class
