''' <summary>
''' Reads an answer of the product registration server (&lt;QueryResult&gt;) and stores what it holds in the settings.
''' </summary>
Public Class clsQueryResult
    Public xmlDoc As New XmlDocument
    Public PSettingsINI As clsPSettingsINI
    Public SerialNumbers As String
    Public ComputerName As String
    Public UserEmail As String
    Public UserFName As String
    Public UserSName As String

    Public Function ProcessQResult() As String
        Return NodeText("Result")
    End Function

    ''' <summary>
    ''' Stores the date of the server's time as the last run date when the answer holds a valid one.
    ''' </summary>
    Public Function StoreServerTime() As Boolean
        Dim ServerTime As Date
        If Not Date.TryParseExact(NodeText("ServerTime"), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, ServerTime) Then
            Return False
        End If
        PSettingsINI.LastRunDate = ServerTime.Date
        Return True
    End Function

    ''' <summary>
    ''' False: stores this computer's serial numbers and user, and the licence values of the answer.
    ''' True: clears the serial numbers and sets every subscription value to no subscription at all.
    ''' </summary>
    Public Function StoreServerInfo(ByVal ResetLicence As Boolean) As Boolean
        Try
            If ResetLicence Then
                PSettingsINI.SerialNumbers = ""
                PSettingsINI.SubsBased = "No"
                PSettingsINI.SubsExpDate = Nothing
                PSettingsINI.TerminateAfterSubsExpiry = "No"
                PSettingsINI.AllowtoRun = "No"
                PSettingsINI.RunsTimeZone = "0"
                PSettingsINI.NoofRuns = "0"
                PSettingsINI.RunsUsed = ""
                PSettingsINI.WarningPeriod = "0"
                PSettingsINI.WarningMsg = ""
                PSettingsINI.FinalWarningMsg = ""
            Else
                Dim SubsExpDate As String = NodeText("SubsExpDate")
                PSettingsINI.SerialNumbers = SerialNumbers
                PSettingsINI.ComputerName = ComputerName
                PSettingsINI.UserEmail = UserEmail
                PSettingsINI.UserFName = UserFName
                PSettingsINI.UserSName = UserSName
                PSettingsINI.ProductKey = NodeText("ProductKey")
                PSettingsINI.SubsBased = NodeText("SubsBased")
                PSettingsINI.SubsExpDate = If(SubsExpDate = "", Nothing, Date.ParseExact(SubsExpDate, "yyyy-MM-dd", CultureInfo.InvariantCulture))
                PSettingsINI.TerminateAfterSubsExpiry = NodeText("TerminateAfterSubsExpiry")
                PSettingsINI.AllowtoRun = NodeText("AllowtoRun")
                PSettingsINI.RunsTimeZone = NodeText("RunsTimeZone")
                PSettingsINI.NoofRuns = NodeText("NoofRuns")
                PSettingsINI.WarningPeriod = NodeText("WarningPeriod")
                PSettingsINI.WarningMsg = NodeText("WarningMsg")
                PSettingsINI.FinalWarningMsg = NodeText("FinalWarningMsg")
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function NodeText(ByVal Name As String) As String
        Dim Node As XmlNode = xmlDoc.SelectSingleNode("/QueryResult/" & Name)
        Return If(Node Is Nothing, "", Node.InnerText.Trim)
    End Function
End Class
