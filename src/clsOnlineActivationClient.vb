''' <summary>
''' Asks the product registration server, whose base URL is the host program's appSettings key RegistrationServerURL.
''' Each query gives True and the answer in QueryResultXML when the server answered, else False.
''' </summary>
Public Class clsOnlineActivationClient
    ''' <summary>
    ''' This holds the body of the last answer. A failed query empties it, so an older answer never
    ''' survives a failure.
    ''' </summary>
    Public QueryResultXML As String = String.Empty

    Public Function GetServerTime() As Boolean
        Return Query("GetServerTime")
    End Function

    Public Function CheckActivation(ByVal ProductKey As String, ByVal ProductTitle As String, ByVal EditionCode As String, ByVal SerialNumbers As String, _
                                    ByVal UserEmail As String, ByVal UserFName As String, ByVal UserSName As String, ByVal DblCheck As Boolean, ByVal RunStats As String) As Boolean
        ' Names and Values are paired by index, and this order is the order of the parameters in
        ' the query string.
        Dim Names() As String = {"ProductKey", "ProductTitle", "EditionCode", "SerialNumbers", "UserEmail", "UserFName", "UserSName", "DblCheck", "RunStats"}
        Dim Values() As String = {ProductKey, ProductTitle, EditionCode, SerialNumbers, UserEmail, UserFName, UserSName, CStr(DblCheck), RunStats}
        Dim Request As String = "CheckActivation?"
        For i As Integer = 0 To Names.Length - 1
            ' Each value is percent-escaped and Nothing is sent as empty. For example, DblCheck
            ' False with an empty RunStats ends the query with "&DblCheck=False&RunStats=".
            Request &= If(i > 0, "&", "") & Names(i) & "=" & Uri.EscapeDataString(If(Values(i), ""))
        Next
        Return Query(Request)
    End Function

    Private Function Query(ByVal Request As String) As Boolean
        Try
            Using Client As New WebClient
                Client.Encoding = Encoding.UTF8
                ' The request is appended directly to the configured base URL, so that base must
                ' end with the separator the server expects, for example a trailing slash before
                ' "GetServerTime".
                QueryResultXML = Client.DownloadString(ConfigurationManager.AppSettings("RegistrationServerURL") & Request)
            End Using
            Return True
        Catch ex As Exception
            QueryResultXML = String.Empty
            Return False
        End Try
    End Function
End Class
