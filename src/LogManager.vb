' Posts log records as JSON to two web endpoints whose URLs come from application settings: one
' takes error reports, the other takes batches of duplicate rows. Each public sender builds a
' dictionary and awaits SendPostRequest, which serializes the dictionary and posts it. Any
' exception raised inside a sender's Try goes to the debug output instead of reaching the caller.
Imports System.Net.Http
Imports System.Web.Script.Serialization

Public Class LogManager
    ' The script URLs come from the settings ErrorLogUrl and DuplicateDataUrl.
    Private Shared ReadOnly URL_ERROR_LOG As String = My.Settings.ErrorLogUrl
    Private Shared ReadOnly URL_DUPLICATE_DATA As String = My.Settings.DuplicateDataUrl

    ' --- Duplicate Data ---
    Public Shared Async Sub SendDuplicateDataAsync(rows As List(Of Dictionary(Of String, String)))
        Try
            ' An empty batch sends nothing, and a Nothing list throws here and lands in the Catch
            ' below.
            If rows.Count = 0 Then Return

            Dim logs As New Dictionary(Of String, Object)
            logs.Add("rows", rows)

            Await SendPostRequest(URL_DUPLICATE_DATA, logs)

        Catch ex As Exception
            Debug.WriteLine("SendDuplicate Error: " & ex.Message)
        End Try
    End Sub

    ' --- Error Log ---
    Public Shared Async Sub SendLogAsync(appName As String, position As String, errorMsg As String, puser As String)
        Try
            Dim logs As New Dictionary(Of String, String)
            logs.Add("appName", appName)
            logs.Add("stackTrace", position)
            logs.Add("errorMessage", errorMsg)
            ' The user field joins the caller's user with the Windows account and the machine, so
            ' "", "ops" and "WS01" give "-ops (WS01)".
            logs.Add("userName", puser & "-" & Environment.UserName & " (" & Environment.MachineName & ")")

            Await SendPostRequest(URL_ERROR_LOG, logs)
        Catch ex As Exception
            Debug.WriteLine("Log Error: " & ex.Message)
        End Try
    End Sub

    ' --- Helper: Send to Web ---
    Private Shared Async Function SendPostRequest(targetUrl As String, payloadObj As Object) As Task
        Using client As New HttpClient()
            Dim serializer As New JavaScriptSerializer()
            Dim jsonString As String = serializer.Serialize(payloadObj)
            Dim content As New StringContent(jsonString, Text.Encoding.UTF8, "application/json")

            ' The response is not inspected, so a failing HTTP status raises nothing and only
            ' transport errors reach the senders' Catch.
            Await client.PostAsync(targetUrl, content)
        End Using
    End Function

End Class
