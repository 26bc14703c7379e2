Imports System.IO


Partial Public Class clsActivation
    Public DblCheckActStatusThread As Threading.Thread
    Public Event DblCheckActStatusComplete(ByVal ActivationResult As ActivationResultStatus, ByVal rtnMsg As String)

    Private m_AppPath As String
    Private m_MyProdInfo As ProdInfo
    Private m_CurProdEditionName As String
    Private m_PSettingsINI As clsPSettingsINI

    Private m_LastUpdateCheckDate As Date

    Private m_Piracy As clsPiracy
    Private m_GenSerialNumbers As String

    Private Structure MonthStats
        Public StatsDate As Date
        Public Runs As Integer
    End Structure

    Public ReadOnly Property PSettingsINI() As clsPSettingsINI
        Get
            Return m_PSettingsINI
        End Get
    End Property

    Public ReadOnly Property LastUpdateCheckDate() As Date
        Get
            Return m_LastUpdateCheckDate
        End Get
    End Property

    Public ReadOnly Property CurProdEditionName() As String
        Get
            Return m_CurProdEditionName
        End Get
    End Property

    Public ReadOnly Property MyProdInfo() As ProdInfo
        Get
            Return m_MyProdInfo
        End Get
    End Property

    Public Structure EditionCodeInfo
        Dim Professional As String
        Dim Enterprise As String
        Dim Consultant As String
        Dim ConsultantAuthor As String
    End Structure

    Public Structure ProdInfo
        Dim ProductTitle As String
        Dim EditionCode As String
        Dim AllEditionCode As EditionCodeInfo
        Dim CurProdEdition As ProductEdition
        Dim YearVersion As String
        Dim IsDemoVersion As Boolean
        Dim ActiveProfiles As String
    End Structure

    Public Enum ProductEdition
        Professional = 0
        Enterprise = 1
        Consultant = 2
        ConsultantAuthor = 3
    End Enum

    Public Enum ActivationResultStatus
        ''' <summary>
        ''' The product has just been activated successfully in this run (but not yet activated before).
        ''' </summary>
        Activated = 0
        ''' <summary>
        ''' The product has been previously activated successfully.
        ''' </summary>
        AlreadyActivated = 1
        ''' <summary>
        ''' The product has not been activated yet and is not in grace period.
        ''' </summary>
        NonActivated = 2
        ''' <summary>
        ''' The product is not activated yet but it is within grace period of the unactivated copy.
        ''' </summary>
        InGracePeriod = 3
        ''' <summary>
        ''' For subscription based license whose subscription expires and the maxim used days after expiry have reached, 
        ''' the program will be terminated.
        ''' </summary>
        SubsExpired = 4
    End Enum


    Public Function InitializeProductInfo(Optional ByVal ProgLabel As Label = Nothing) As Boolean
        Dim RubbishStr As String = String.Empty
        Try
            'Check if the activation related sections in PSettings.ini has been encrypted by checking if there is a "Rubbish.ini" 
            'in the program's folder.
            'If it exists, it implies that the ini file has been encrypted. Before we read from the ini (which are in the Rubbish.ini)
            'to the PSettings.ini file, we need to retrieve the encrypted values of Version Code in Application section.
            'This encrypted string will be passed to clsOnlineActvCodeGen to generate the activation code.
            'After the retrieval is done, we remove the file. 
            If File.Exists(m_AppPath & "\Rubbish.ini") = True Then
                If ProgLabel IsNot Nothing Then
                    ProgLabel.Text = " Obtaining Version Code..."
                    ProgLabel.Refresh()
                End If
                RubbishStr = Trim(INIAcc.INIRead(m_AppPath & "\Rubbish.ini", "Application", "VersionCode", ""))
                Kill(m_AppPath & "\Rubbish.ini")
            End If

            m_PSettingsINI.ProgLabel = ProgLabel

            If m_PSettingsINI.DecryptPSINI Then

                'If GetSetAppInfoInINI failed (i.e. return false), we will just exit the sub with false as the return value.
                'However, if it is because no INIs were found, then the caller (as far as new transfer product is concerned) must catch
                'this error. This is because the error message in this case will be different from (i.e. more informative) the general
                'error message for failure.
                If Not m_PSettingsINI.GetSetAppInfoInINI(RubbishStr, m_MyProdInfo, m_LastUpdateCheckDate) Then
                    Return False
                Else
                    m_Piracy = New clsPiracy
                    m_Piracy.AppPath = m_AppPath
                    m_GenSerialNumbers = m_Piracy.GetSerialNumbers(MyProdInfo.EditionCode, MyProdInfo.ProductTitle)
                    m_PSettingsINI.EncryptPSINI(True)
                End If

            Else
                Return False
            End If

            m_CurProdEditionName = System.Enum.GetName(GetType(ProductEdition), m_MyProdInfo.CurProdEdition)

            'If the product is Policies Manual, set the Current Product Edition to Policies Manual.
            'Otherwise, set it to Performance Review.
            'The program will tell which application to run. No matter which program is run, the common code will be called and edition name
            'will be passed to the common program.
            'If the program end up running the Policies Manual, then the edition name will be either of the Policies Manual
            'editions.
            'Otherwise, if it is Performance Review, then the edition name will be the Performance Review editions.
            If InStr(m_MyProdInfo.ProductTitle.ToUpper, "POLICIES MANUAL") > 0 Then
                If String.Compare(m_CurProdEditionName, "Professional", True) = 0 Then
                    m_CurProdEditionName = "Professional"
                ElseIf String.Compare(m_CurProdEditionName, "Enterprise", True) = 0 Then
                    m_CurProdEditionName = "Enterprise"
                ElseIf String.Compare(m_CurProdEditionName, "Consultant", True) = 0 Then
                    m_CurProdEditionName = "Consultant"
                ElseIf String.Compare(m_CurProdEditionName, "ConsultantAuthor", True) = 0 Then
                    m_CurProdEditionName = "Enterprise Gold"
                Else
                    m_CurProdEditionName = "No edition set"
                End If
            ElseIf InStr(m_MyProdInfo.ProductTitle.ToUpper, "PERFORMANCE REVIEW") > 0 Then
                If String.Compare(m_CurProdEditionName, "Professional", True) = 0 Then
                    m_CurProdEditionName = "Professional"
                ElseIf String.Compare(m_CurProdEditionName, "Enterprise", True) = 0 Then
                    m_CurProdEditionName = "Enterprise"
                ElseIf String.Compare(m_CurProdEditionName, "Consultant", True) = 0 Then
                    m_CurProdEditionName = "Consultant"
                ElseIf String.Compare(m_CurProdEditionName, "ConsultantAuthor", True) = 0 Then
                    m_CurProdEditionName = "Enterprise Gold"
                Else
                    m_CurProdEditionName = "No edition set"
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error in InitializeProductInfo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    Public Function CheckActivationStatus(ByVal IsFromMenu As Boolean) As ActivationResultStatus
        Try
            Dim FormActv As frmActivationWizard
            Dim ActvStatus As ActivationResultStatus
            Dim LastActvDate As Date

            If m_PSettingsINI.DecryptPSINI Then

                Dim CurrentSysDate As Date = New Date(Now.Year, Now.Month, Now.Day)

                Select Case m_PSettingsINI.SerialNumbers.ToUpper
                    Case m_GenSerialNumbers.ToUpper
                        ActvStatus = ActivationResultStatus.AlreadyActivated
                    Case Else
                        Dim GracePeriod, GracePeriodUsed As Integer
                        Dim LastRunDate, FirstRunDate As Date

                        GracePeriod = CInt(m_PSettingsINI.GracePeriod)
                        FirstRunDate = m_PSettingsINI.FirstRunDate

                        If FirstRunDate = Nothing Then
                            m_PSettingsINI.FirstRunDate = CurrentSysDate
                            FirstRunDate = m_PSettingsINI.FirstRunDate
                        End If

                        LastRunDate = m_PSettingsINI.LastRunDate
                        If LastRunDate = Nothing Then
                            m_PSettingsINI.LastRunDate = CurrentSysDate
                            LastRunDate = m_PSettingsINI.LastRunDate
                        End If

                        'If the last run date is later than the current system date, it indicates the adjustment of machine clock.
                        'In this scenario, the program will be terminated with an error message that asks the user to adjust the
                        'machine clock back to what it was previously.
                        If CurrentSysDate < LastRunDate Then
                            Dim ErrMsg As String = "There has been an adjustment to the clock in the computer." & _
                                vbCrLf & "Please, change the clock back to what it was or uninstall/reinstall the product."
                            Throw New Exception(ErrMsg)
                        Else
                            'Update the last run date with the current date
                            m_PSettingsINI.LastRunDate = CurrentSysDate
                        End If

                        If IsFromMenu Then
                            FormActv = New frmActivationWizard
                            FormActv.AppPath = m_AppPath
                            FormActv.CurProdEditionName = Me.CurProdEditionName
                            FormActv.PSettingsINI = m_PSettingsINI
                            FormActv.ShowDialog()
                            ActvStatus = FormActv.ActivationResult
                        Else
                            GracePeriodUsed = Math.Abs(DateDiff(DateInterval.Day, CurrentSysDate, FirstRunDate))

                            If GracePeriod > GracePeriodUsed Then
                                m_PSettingsINI.GracePeriodLeft = (GracePeriod - GracePeriodUsed)
                                Dim NagScreen As frmNagScreen
                                NagScreen = New frmNagScreen
                                NagScreen.MyProdInfo = MyProdInfo
                                NagScreen.DaysLeft = GracePeriod - GracePeriodUsed
                                NagScreen.ShowDialog()
                                ActvStatus = ActivationResultStatus.InGracePeriod
                            Else
                                If m_MyProdInfo.IsDemoVersion Then
                                    m_PSettingsINI.GracePeriodLeft = (GracePeriod - GracePeriodUsed)
                                    Dim NagScreen As frmNagScreen
                                    NagScreen = New frmNagScreen
                                    NagScreen.MyProdInfo = MyProdInfo
                                    NagScreen.DaysLeft = GracePeriod - GracePeriodUsed
                                    NagScreen.ShowDialog()
                                    ActvStatus = ActivationResultStatus.NonActivated
                                Else
                                    m_PSettingsINI.GracePeriodLeft = 0
                                    FormActv = New frmActivationWizard
                                    FormActv.AppPath = m_AppPath
                                    FormActv.CurProdEditionName = Me.CurProdEditionName
                                    FormActv.PSettingsINI = m_PSettingsINI
                                    FormActv.ShowDialog()
                                    ActvStatus = FormActv.ActivationResult
                                End If
                            End If
                        End If
                End Select

                If ActvStatus = ActivationResultStatus.Activated Or _
                    ActvStatus = ActivationResultStatus.AlreadyActivated Then

                    If Me.isWebConnectionOK Then
                        Dim OnlineConnection As clsOnlineActivationClient
                        OnlineConnection = New clsOnlineActivationClient
                        If OnlineConnection.GetServerTime Then
                            If Not String.IsNullOrEmpty(OnlineConnection.QueryResultXML) Then
                                Dim QueryResult As clsQueryResult
                                QueryResult = New clsQueryResult
                                QueryResult.PSettingsINI = m_PSettingsINI
                                Try
                                    If File.Exists(Path.Combine(m_AppPath, "ServerTimeXml.txt")) Then
                                        File.Delete(Path.Combine(m_AppPath, "ServerTimeXml.txt"))
                                    End If
                                Catch ex As Exception

                                End Try

                                Using sw As StreamWriter = New StreamWriter(Path.Combine(m_AppPath, "ServerTimeXml.txt"))
                                    sw.Write(OnlineConnection.QueryResultXML)
                                End Using

                                Try
                                    QueryResult.xmlDoc.LoadXml(OnlineConnection.QueryResultXML)
                                    If QueryResult.StoreServerTime Then
                                        LastActvDate = m_PSettingsINI.LastRunDate
                                    Else
                                        LastActvDate = CurrentSysDate
                                    End If
                                Catch ex As Exception
                                    MsgBox("Invalid feed back from server. Program will continue the process." & vbCrLf & OnlineConnection.QueryResultXML, MsgBoxStyle.Information, "CheckActivationStatus")
                                    LastActvDate = CurrentSysDate
                                End Try
                            Else
                                LastActvDate = CurrentSysDate
                            End If
                        Else
                            LastActvDate = CurrentSysDate
                        End If
                    Else
                        MsgBox("Internet connection is not available. Program will continue the process.", MsgBoxStyle.Information, "CheckActivationStatus")
                        LastActvDate = CurrentSysDate
                    End If

                    RecordProgramRunStats(LastActvDate)
                End If

                m_PSettingsINI.EncryptPSINI(True)

            Else
                ActvStatus = ActivationResultStatus.NonActivated
            End If

            Return ActvStatus

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error in ProductActivated", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return ActivationResultStatus.NonActivated
        End Try
    End Function

    Public Function DblCheckActivationStatus() As ActivationResultStatus
        DblCheckActStatusThread = New Threading.Thread(AddressOf RunDblCheckActStatus)
        DblCheckActStatusThread.Start()
    End Function

    Public Sub RunDblCheckActStatus()
        Dim ActvStatus As ActivationResultStatus
        Dim rtnMsg As String = String.Empty
        Try

            If m_PSettingsINI.DecryptPSINI Then
                ActvStatus = CheckWiththeUpdatedLicInfo(rtnMsg, DownloadAndSetSvrInfo(rtnMsg))
                m_PSettingsINI.EncryptPSINI(True)
            Else
                ActvStatus = ActivationResultStatus.Activated
            End If
            RaiseEvent DblCheckActStatusComplete(ActvStatus, rtnMsg)

        Catch ex As Exception
            RaiseEvent DblCheckActStatusComplete(ActivationResultStatus.Activated, rtnMsg)
        End Try


    End Sub

    Private Function ReadEntireFile(ByVal FileName As String) As String
        Dim SR As StreamReader
        Dim S As String
        'Open the file for reading:
        SR = New StreamReader(FileName)
        'Read the entire file:
        S = SR.ReadToEnd
        SR.Close()
        Return S
    End Function

    Public Sub New(ByVal AppPath As String, ByVal PiracyIniFileName As String)
        INIAcc = New INIAccess
        m_AppPath = AppPath
        m_PSettingsINI = New clsPSettingsINI(m_AppPath, PiracyIniFileName)
    End Sub

    Private Function DownloadAndSetSvrInfo(ByRef rtnMsg As String) As Boolean
        Try
            Dim OnlineConnection As clsOnlineActivationClient
            Dim EditionCode, SerialNumbers As String
            Dim ProdTitle As String
            Dim ProductKey As String
            Dim qResult As clsQueryResult
            Dim cRtn As Boolean
            OnlineConnection = New clsOnlineActivationClient
            ProdTitle = m_PSettingsINI.ProductTitle
            EditionCode = m_PSettingsINI.EditionCode
            ProductKey = m_PSettingsINI.ProductKey
            Dim UEmail, UFName, UsName As String
            Dim ProcResult As String

            UEmail = m_PSettingsINI.UserEmail
            UFName = m_PSettingsINI.UserFName
            UsName = m_PSettingsINI.UserSName

            If OnlineConnection.CheckActivation(ProductKey, ProdTitle, EditionCode, m_GenSerialNumbers, "", "", "", True, GetProgramRunStats) Then
                If Not String.IsNullOrEmpty(OnlineConnection.QueryResultXML) Then
                    qResult = New clsQueryResult
                    qResult.SerialNumbers = m_GenSerialNumbers
                    qResult.ComputerName = My.Computer.Name
                    qResult.UserEmail = UEmail
                    qResult.UserFName = UFName
                    qResult.UserSName = UsName
                    qResult.PSettingsINI = m_PSettingsINI
                    qResult.xmlDoc.LoadXml(OnlineConnection.QueryResultXML)
                    ProcResult = qResult.ProcessQResult

                    If ProcResult = "Activated" Then
                        If Not qResult.StoreServerInfo(False) Then
                            Throw New Exception("Failed to store server information.")
                        End If
                    Else
                        If Not qResult.StoreServerInfo(True) Then
                            Throw New Exception("Failed to store server information.")
                        End If

                        Select Case ProcResult
                            Case "ProdKeyNotExist"
                                rtnMsg = "The product key no longer exists in BRADANOR Product Registration Server."
                            Case "ProdEditionNotMatch"
                                rtnMsg = "Either product title or product edition no longer matches the license information under this product key."
                            Case "LicNotAssigned"
                                rtnMsg = "The license information under this product key no longer exists in BRADANOR Product Registration Server."
                            Case "NonActivated"
                                rtnMsg = "The license information under this product key no longer exists in BRADANOR Product Registration Server."
                        End Select
                    End If
                    qResult.xmlDoc.Save(m_AppPath & "\QueryResultXML.xml")
                    cRtn = True
                Else
                    cRtn = False
                End If
            Else
                cRtn = False
            End If
            Return cRtn
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error in DownloadAndSetSvrInfo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    Private Function CheckWiththeUpdatedLicInfo(ByRef rtnMsg As String, ByVal DnSetSvrInfoSucceeded As Boolean) As ActivationResultStatus
        Try
            Dim IsSubscriptionBased As String
            Dim SubsExpDate As Date
            Dim CurrentDate As Date
            Dim SerialNum As String
            Dim DiffInDays As Integer
            Dim LastRunDate As Date
            Dim AllowtoRun As Integer
            Dim NoRunsAfterSubsExpired As Integer
            Dim NoRunsUsed As Integer
            Dim WarningPeriod As Integer

            SerialNum = m_PSettingsINI.SerialNumbers

            Select Case SerialNum.ToUpper
                Case m_GenSerialNumbers.ToUpper

                    IsSubscriptionBased = m_PSettingsINI.SubsBased()

                    CurrentDate = New Date(Now.Year, Now.Month, Now.Day)
                    LastRunDate = m_PSettingsINI.LastRunDate
                    DiffInDays = DateDiff(DateInterval.Day, CurrentDate, LastRunDate)

                    'Check if the updated license information is subscription based.
                    'If not, then set CheckWiththeUpdatedLicInfo as Activated Status.

                    If IsSubscriptionBased.ToUpper = "NO" Then
                        CheckWiththeUpdatedLicInfo = ActivationResultStatus.Activated
                        Exit Function
                    End If

                    'This is the condition where the online query has failed, then CurrentDate is the LastRunDate plus the 
                    'accumulated difference between ServerDate and CurrentSysDate (LastRunDate and CurrentSysDate).
                    'This is stored in DiffInDays. However, if  DiffInDays returns 0, it indicates there are only same day runs.
                    'In this case, just set the CurrentDate to the LastRunDate. (this has the same effect as not adding DiffInDays
                    'as it is 0).
                    'If DiffInDays is more than a day, which implies that it has gone past last run before, then their values are
                    'adjusted.
                    If Not DnSetSvrInfoSucceeded Then
                        If CurrentDate < LastRunDate AndAlso DiffInDays > 1 Then
                            m_PSettingsINI.DiffInDays = 0
                            rtnMsg = "There has been an adjustment to the clock in the computer." & _
                                      vbCrLf & "Please, correct the time on the local clock and try again."

                            CheckWiththeUpdatedLicInfo = ActivationResultStatus.NonActivated
                            Exit Function
                        Else
                            m_PSettingsINI.LastRunDate = CurrentDate
                            CurrentDate = CurrentDate.AddDays(m_PSettingsINI.DiffInDays)
                        End If
                    Else
                        m_PSettingsINI.DiffInDays = DiffInDays
                        CurrentDate = LastRunDate
                    End If

                    'Check if the Subscription Expiry Date has been downloaded.
                    SubsExpDate = m_PSettingsINI.SubsExpDate

                    'If not, then the updated license is most likely to be a renewed one and there are no check of subscription expiry 
                    'date in the server. Just set CheckWiththeUpdatedLicInfo as Activation Status.
                    'This is, however, not the case for new license, as a SubsExpDate of 1/1/1 will be assigned in this case 
                    'by the server until the subscription type is set.
                    If SubsExpDate = Nothing Then
                        CheckWiththeUpdatedLicInfo = ActivationResultStatus.Activated
                        Exit Function
                    End If

                    'If the check of subscription expiry date has been done and has expired (as the subscription date has been checked
                    '(CheckWiththeUpdatedLicInfo as Valid) and the current date is later than subscription expiry date).
                    If CurrentDate > SubsExpDate Then

                        If m_PSettingsINI.TerminateAfterSubsExpiry.ToUpper = "YES" Then
                            If m_PSettingsINI.AllowtoRun.ToUpper = "YES" Then
                                AllowtoRun = CInt(m_PSettingsINI.RunsTimeZone)

                                DiffInDays = Math.Abs(DateDiff(DateInterval.Day, CurrentDate, SubsExpDate))

                                'If AllowtoRun (the days that the program is allowed to run after subscription expires) has been used up, the program
                                'will be terminated with license expired warning and terminate = yes shown in the warning msg.
                                If DiffInDays > AllowtoRun Then
                                    rtnMsg = "Your subscription has expired." & vbNewLine & vbNewLine & "The program will terminate."
                                    CheckWiththeUpdatedLicInfo = ActivationResultStatus.SubsExpired
                                    Exit Function
                                Else
                                    NoRunsAfterSubsExpired = CInt(m_PSettingsINI.NoofRuns)

                                    'Notice that the warning can be turned off by setting Allow to run = no and no of runs allowed = 0.
                                    'The program will count from zero. As a result, if Allow to run is set as 5, program runs check will 
                                    'terminate the program on 6th day and runs count starts from 1st day as 0 instead of 1.
                                    If String.IsNullOrEmpty(m_PSettingsINI.RunsUsed) Then
                                        NoRunsUsed = 0
                                    Else
                                        NoRunsUsed = CInt(m_PSettingsINI.RunsUsed)
                                    End If

                                    If NoRunsAfterSubsExpired > NoRunsUsed Then
                                        NoRunsUsed = NoRunsUsed + 1
                                        m_PSettingsINI.RunsUsed = NoRunsUsed
                                        If (NoRunsAfterSubsExpired - NoRunsUsed) > 0 Then
                                            rtnMsg = "Your subscription has expired." & vbNewLine & vbNewLine & _
                                                        "You have " & CStr(NoRunsAfterSubsExpired - NoRunsUsed) & " more runs after this use."
                                        Else
                                            rtnMsg = "Your subscription has expired." & vbNewLine & vbNewLine & _
                                                        "You have no more runs after this use."
                                        End If
                                        CheckWiththeUpdatedLicInfo = ActivationResultStatus.Activated
                                        Exit Function
                                    Else
                                        rtnMsg = "Your subscription has expired." & vbNewLine & vbNewLine & _
                                                        "You have already reached the limited number of runs after subscription expired." & vbNewLine & _
                                                        "The program will terminate."

                                        CheckWiththeUpdatedLicInfo = ActivationResultStatus.SubsExpired
                                        Exit Function
                                    End If

                                End If
                            Else
                                rtnMsg = "Your subscription has expired." & vbNewLine & vbNewLine & "The program will terminate."
                                CheckWiththeUpdatedLicInfo = ActivationResultStatus.SubsExpired
                                Exit Function
                            End If
                        Else
                            CheckWiththeUpdatedLicInfo = ActivationResultStatus.Activated
                            Exit Function
                        End If

                    Else

                        'The purpose for this calculation here is to get DiffInDays. The above calculation does not calculate
                        'DiffInDays when the program goes into this second branch

                        DiffInDays = Math.Abs(DateDiff(DateInterval.Day, CurrentDate, SubsExpDate))
                        WarningPeriod = CInt(m_PSettingsINI.WarningPeriod)

                        'After gone through the final check of license information, if the period between the date (either the undue online date
                        'or the current system date) and the SubsExpDate is smaller than WarningPeriod, a warning msg with license
                        'expiry info and days left before license expiry will be shown before the subscription date is reached.
                        If DiffInDays <= WarningPeriod And DiffInDays > 0 Then
                            rtnMsg = m_PSettingsINI.WarningMsg
                        ElseIf DiffInDays < 1 Then
                            rtnMsg = m_PSettingsINI.FinalWarningMsg
                        End If

                        CheckWiththeUpdatedLicInfo = ActivationResultStatus.Activated
                        Exit Function
                    End If

                Case Else
                    'If the serial number has changed, DownloadAndSetSvrInfo has already set all subscription based activation related parameters to
                    'no subscription at all.
                    CheckWiththeUpdatedLicInfo = ActivationResultStatus.NonActivated
                    Exit Function
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error in CheckWiththeUpdatedLicInfo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

    End Function

    Private Function GetProgramRunStats() As String
        Return m_PSettingsINI.M6Month & "/" & m_PSettingsINI.M6Year & "/" & m_PSettingsINI.M6Runs & "_" & _
                      m_PSettingsINI.M5Month & "/" & m_PSettingsINI.M5Year & "/" & m_PSettingsINI.M5Runs & "_" & _
                      m_PSettingsINI.M4Month & "/" & m_PSettingsINI.M4Year & "/" & m_PSettingsINI.M4Runs & "_" & _
                      m_PSettingsINI.M3Month & "/" & m_PSettingsINI.M3Year & "/" & m_PSettingsINI.M3Runs & "_" & _
                      m_PSettingsINI.M2Month & "/" & m_PSettingsINI.M2Year & "/" & m_PSettingsINI.M2Runs & "_" & _
                      m_PSettingsINI.M1Month & "/" & m_PSettingsINI.M1Year & "/" & m_PSettingsINI.M1Runs
    End Function

    Private Function isWebConnectionOK() As Boolean
        Dim objResp As System.Net.WebResponse
        Dim objWebReq As System.Net.WebRequest
        Try
            objWebReq = System.Net.WebRequest.Create("http://www.bradanor.com/")
            objResp = objWebReq.GetResponse
            objResp.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
