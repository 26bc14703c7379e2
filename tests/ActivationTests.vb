''' <summary>
''' Runs clsActivation and the settings file from start to end in a fresh app folder for each test.
''' NewAppFolder takes (section, key, value) triples that override the default settings.
''' AnswerDialogs runs its second delegate and hands each dialog shown meanwhile to the first, which
''' records the dialog and closes it so the call can return. The tests check the results both
''' through the public status values and by decrypting the settings file afterwards. The
''' server-facing tests expect the registration server to refuse with ProdKeyNotExist.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub InitializeProductInfo_ReadsTheSettingsAndLeavesThemEncrypted()
        Dim Folder As String = NewAppFolder()
        Dim SettingsFile As String = Path.Combine(Folder, "PSettings.ini")
        ' A leftover Rubbish.ini with a VersionCode is expected to be merged in: the code ends up
        ' in PSettings.ini and Rubbish.ini is deleted.
        File.WriteAllText(Path.Combine(Folder, "Rubbish.ini"), "[Application]" & vbCrLf & "VersionCode=VC-2026-01" & vbCrLf)
        Dim Activation As New clsActivation(Folder, "PSettings.ini")

        Assert.True(Activation.InitializeProductInfo())
        Assert.Equal("Performance Review", Activation.MyProdInfo.ProductTitle)
        Assert.Equal("Enterprise", Activation.CurProdEditionName)
        Assert.False(File.Exists(Path.Combine(Folder, "Rubbish.ini")))
        Assert.Equal("VC-2026-01", INIAcc.INIRead(SettingsFile, "Application", "VersionCode", ""))
        ' After InitializeProductInfo, the file must be left marked Encrypted=Yes, with
        ' GracePeriod no longer stored as its plain value.
        Assert.Equal("Yes", INIAcc.INIRead(SettingsFile, "Application", "Encrypted", ""))
        Assert.NotEqual("30", INIAcc.INIRead(SettingsFile, "Activation", "GracePeriod", ""))

        'A second run reads the encrypted settings again.
        Assert.True(New clsActivation(Folder, "PSettings.ini").InitializeProductInfo())
        ' A fresh clsPSettingsINI decrypts the file to check the plain value. This marks the file
        ' plain, which is harmless in a folder used by one test only.
        Dim Settings As New clsPSettingsINI(Folder, "PSettings.ini")
        Assert.True(Settings.DecryptPSINI())
        Assert.Equal("30", Settings.GracePeriod)
    End Sub

    <Fact>
    Public Sub InitializeProductInfo_NamesTheEditionByProductFamily()
        ' The edition name depends on the title as well as the code: the same code gives
        ' Enterprise Gold for two titles and ConsultantAuthor for a third.
        Assert.Equal("Enterprise Gold", EditionName("Policies Manual", "PRM-CAU-2026"))
        Assert.Equal("Enterprise Gold", EditionName("Performance Review", "PRM-CAU-2026"))
        Assert.Equal("ConsultantAuthor", EditionName("Payroll", "PRM-CAU-2026"))
        'An edition code that matches none of the four editions.
        Assert.Null(EditionName("Performance Review", "PRM-XYZ-2026"))
    End Sub

    Private Function EditionName(ByVal ProductTitle As String, ByVal EditionCode As String) As String
        Dim Activation As New clsActivation(NewAppFolder("Application", "ProductTitle", ProductTitle, "Application", "EditionCode", EditionCode), "PSettings.ini")
        ' A failed initialization returns Nothing, so Assert.Null covers the unknown edition code.
        Return If(Activation.InitializeProductInfo(), Activation.CurProdEditionName, Nothing)
    End Function

    <Fact>
    Public Sub InitializeProductInfo_NamesAMissingSettingsFile()
        Dim Message As String = ""
        ' Result starts True, so the assert proves that False was actually returned.
        Dim Result As Boolean = True
        AnswerDialogs(Sub(Dialog)
                          Message = MessageText(Dialog)
                          Dialog.Close()
                      End Sub, Sub() Result = New clsActivation(NewAppFolder(), "Missing.ini").InitializeProductInfo())
        Assert.False(Result)
        ' The dialog shown for the missing settings file is expected to name that file.
        Assert.Contains("Missing.ini", Message)
    End Sub

    <Fact>
    Public Sub DecryptPSINI_RefusesValuesThatDoNotDecrypt()
        ' Marking plain values as encrypted makes them fail to decode, so DecryptPSINI must return
        ' False.
        Dim Activation As New clsActivation(NewAppFolder("Application", "Encrypted", "Yes"), "PSettings.ini")
        Assert.False(Activation.PSettingsINI.DecryptPSINI())
    End Sub
End Class

Public Class StartupCheckTests
    ''' <summary>
    ''' This records the last dialog seen: its type name, then the nag screen's label or the message
    ''' text.
    ''' </summary>
    Private m_Shown As String

    <Fact>
    Public Sub FirstRun_ShowsTheDaysLeftAndIsInGracePeriod()
        Dim Folder As String = NewAppFolder()

        ' A first run in a fresh folder is expected to give InGracePeriod, show 30 days left, and
        ' store today as FirstRunDate with 30 days remaining.
        Assert.Equal(clsActivation.ActivationResultStatus.InGracePeriod, CheckAtStartUp(Folder))
        Assert.Contains("30 days left", m_Shown)
        Dim Settings As New clsPSettingsINI(Folder, "PSettings.ini")
        Assert.True(Settings.DecryptPSINI())
        Assert.Equal(Today, Settings.FirstRunDate)
        Assert.Equal(30, Settings.GracePeriodLeft)
    End Sub

    <Fact>
    Public Sub PastGracePeriodOrClockSetBack_IsNotActivated()
        ' A first run 40 days back is past the default grace period of 30 days.
        Dim FortyDaysBack As String = Today.AddDays(-40).ToString("yyyy-MM-dd")

        ' A demo version shows the nag screen saying that the evaluation period has ended.
        Assert.Equal(clsActivation.ActivationResultStatus.NonActivated,
                     CheckAtStartUp(NewAppFolder("Activation", "FirstRunDate", FortyDaysBack, "Application", "IsDemoVersion", "Yes")))
        Assert.Contains("evaluation period has ended", m_Shown)

        ' Without the demo flag, the activation wizard is shown instead. Closing it unanswered
        ' leaves the status NonActivated.
        Assert.Equal(clsActivation.ActivationResultStatus.NonActivated, CheckAtStartUp(NewAppFolder("Activation", "FirstRunDate", FortyDaysBack)))
        Assert.StartsWith("frmActivationWizard", m_Shown)

        ' A last run date a week ahead of today is taken as the clock having been set back.
        Assert.Equal(clsActivation.ActivationResultStatus.NonActivated,
                     CheckAtStartUp(NewAppFolder("Activation", "LastRunDate", Today.AddDays(7).ToString("yyyy-MM-dd"))))
        Assert.Contains("adjustment to the clock", m_Shown)
    End Sub

    'Runs the start-up check and closes the dialog it shows, keeping what it said in m_Shown.
    Private Function CheckAtStartUp(ByVal Folder As String) As clsActivation.ActivationResultStatus
        Dim Activation As New clsActivation(Folder, "PSettings.ini")
        ' Status starts as Activated, so each assert proves that the check returned its own value.
        Dim Status As clsActivation.ActivationResultStatus = clsActivation.ActivationResultStatus.Activated
        Assert.True(Activation.InitializeProductInfo())
        AnswerDialogs(Sub(Dialog)
                          m_Shown = Dialog.GetType().Name & ": " & If(TypeOf Dialog Is frmNagScreen, CType(Dialog, frmNagScreen).lblMessage.Text, MessageText(Dialog))
                          Dialog.Close()
                      End Sub, Sub() Status = Activation.CheckActivationStatus(False))
        Return Status
    End Function
End Class

Public Class MenuActivationTests

    <Fact>
    Public Sub MenuActivation_RefusedByTheServer_StaysNonActivated()
        Dim Folder As String = NewAppFolder()
        Dim Activation As New clsActivation(Folder, "PSettings.ini")
        Dim Status As clsActivation.ActivationResultStatus = clsActivation.ActivationResultStatus.Activated
        Dim Refusal As String = ""
        Dim StayedOpen As Boolean

        Assert.True(Activation.InitializeProductInfo())
        AnswerDialogs(Sub(Dialog)
                          Dim Wizard As frmActivationWizard = CType(Dialog, frmActivationWizard)
                          ' The wizard's fields are filled and Activate is clicked while the
                          ' wizard is shown, then Cancel closes it.
                          Wizard.txtProductKey.Text = "KEY-0001"
                          Wizard.txtEmail.Text = "jane@example.com"
                          Wizard.txtFName.Text = "Jane"
                          Wizard.txtSName.Text = "Doe"
                          Wizard.btnActivate.PerformClick()
                          Refusal = Wizard.lblStatus.Text
                          StayedOpen = Wizard.Visible
                          Wizard.btnCancel.PerformClick()
                      End Sub, Sub() Status = Activation.CheckActivationStatus(True))

        ' A refusal is expected to show the ProdKeyNotExist text, keep the wizard open, leave the
        ' status NonActivated and store no serial numbers.
        Assert.Equal("The product key does not exist in the product registration server.", Refusal)
        Assert.True(StayedOpen)
        Assert.Equal(clsActivation.ActivationResultStatus.NonActivated, Status)
        Dim Settings As New clsPSettingsINI(Folder, "PSettings.ini")
        Assert.True(Settings.DecryptPSINI())
        Assert.Equal("", Settings.SerialNumbers)
    End Sub

    <Fact>
    Public Sub QueryResult_StoresTheLicenceAndServerTimeOrResetsThem()
        ' clsActivation is used only to get the settings object for the new folder.
        Dim Settings As clsPSettingsINI = New clsActivation(NewAppFolder(), "PSettings.ini").PSettingsINI
        Dim QueryResult As New clsQueryResult With {.PSettingsINI = Settings, .SerialNumbers = "AAAA-BBBB-CCCC-DDDD", .ComputerName = "PC1",
                                                    .UserEmail = "jane@example.com", .UserFName = "Jane", .UserSName = "Doe"}
        ' The answer has no FinalWarningMsg node, so NodeText gives "" for it.
        QueryResult.xmlDoc.LoadXml("<QueryResult><ServerTime>2026-03-04 10:20:30</ServerTime><Result>Activated</Result><ProductKey>KEY-0001</ProductKey>" &
            "<SubsBased>Yes</SubsBased><SubsExpDate>2027-01-31</SubsExpDate><TerminateAfterSubsExpiry>Yes</TerminateAfterSubsExpiry><AllowtoRun>Yes</AllowtoRun>" &
            "<RunsTimeZone>5</RunsTimeZone><NoofRuns>3</NoofRuns><WarningPeriod>14</WarningPeriod><WarningMsg>Renew soon</WarningMsg></QueryResult>")

        Assert.Equal("Activated", QueryResult.ProcessQResult())
        Assert.True(QueryResult.StoreServerTime())
        ' Only the date part of the server time is stored.
        Assert.Equal(New Date(2026, 3, 4), Settings.LastRunDate)
        Assert.True(QueryResult.StoreServerInfo(False))
        Assert.Equal("AAAA-BBBB-CCCC-DDDD", Settings.SerialNumbers)
        Assert.Equal("Jane", Settings.UserFName)
        Assert.Equal("KEY-0001", Settings.ProductKey)
        Assert.Equal(New Date(2027, 1, 31), Settings.SubsExpDate)
        Assert.Equal("3", Settings.NoofRuns)

        Assert.True(QueryResult.StoreServerInfo(True))
        Assert.Equal("", Settings.SerialNumbers)
        Assert.Equal("No", Settings.SubsBased)
        ' The reset stores an empty SubsExpDate, which reads back as Date.MinValue.
        Assert.Equal(Date.MinValue, Settings.SubsExpDate)
        Assert.Equal("0", Settings.NoofRuns)
        Assert.Equal("", Settings.WarningMsg)

        'An answer without a valid server time leaves the last run date.
        QueryResult.xmlDoc.LoadXml("<QueryResult><ServerTime>soon</ServerTime></QueryResult>")
        Assert.False(QueryResult.StoreServerTime())
        Assert.Equal(New Date(2026, 3, 4), Settings.LastRunDate)
    End Sub
End Class

Public Class LicenceRecheckTests

    <Fact>
    Public Sub Recheck_RefusedByTheServer_ResetsTheLicence()
        ' SubsBased Yes and NoofRuns 3 at the start make the reset visible as No and 0.
        Dim Folder As String = NewAppFolder("Activation", "SubsBased", "Yes", "Activation", "NoofRuns", "3")
        Dim Activation As New clsActivation(Folder, "PSettings.ini")
        Dim Status As clsActivation.ActivationResultStatus = clsActivation.ActivationResultStatus.Activated
        Dim Message As String = ""

        Assert.True(Activation.InitializeProductInfo())
        AddHandler Activation.DblCheckActStatusComplete, Sub(ActivationResult, rtnMsg)
                                                             Status = ActivationResult
                                                             Message = rtnMsg
                                                         End Sub
        ' The re-check runs on DblCheckActStatusThread, so Join waits for the handler before
        ' anything is asserted.
        Activation.DblCheckActivationStatus()
        Activation.DblCheckActStatusThread.Join()

        Assert.Equal(clsActivation.ActivationResultStatus.NonActivated, Status)
        ' A refusal on re-check is expected to give NonActivated, save the server's answer as
        ' QueryResultXML.xml, leave the file encrypted and reset the licence values.
        Assert.StartsWith("The product key no longer exists", Message)
        Assert.True(File.Exists(Path.Combine(Folder, "QueryResultXML.xml")))
        Assert.Equal("Yes", INIAcc.INIRead(Path.Combine(Folder, "PSettings.ini"), "Application", "Encrypted", ""))
        Dim Settings As New clsPSettingsINI(Folder, "PSettings.ini")
        Assert.True(Settings.DecryptPSINI())
        Assert.Equal("No", Settings.SubsBased)
        Assert.Equal("0", Settings.NoofRuns)
    End Sub

    <Fact>
    Public Sub RecordProgramRunStats_CountsTheMonthOrStartsANewOne()
        ' The first day of the month is used so that AddMonths(1) always gives the next month,
        ' whatever today's day is.
        Dim ThisMonth As New Date(Today.Year, Today.Month, 1)
        Dim Activation As New clsActivation(NewAppFolder("Activation", "M1Month", CStr(ThisMonth.Month), "Activation", "M1Year", CStr(ThisMonth.Year),
                                                         "Activation", "M1Runs", "2", "Activation", "M6Month", "1", "Activation", "M6Year", "2020"), "PSettings.ini")
        ' The method is private, so it is reached through reflection.
        Dim Record As MethodInfo = GetType(clsActivation).GetMethod("RecordProgramRunStats", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim Settings As clsPSettingsINI = Activation.PSettingsINI

        ' The same month as M1 adds one run: 2 becomes 3.
        Record.Invoke(Activation, New Object() {Today})
        Assert.Equal("3", Settings.M1Runs)

        ' A new month moves the slots: M1 holds next month with 1 run, M2 holds this month with 3,
        ' and M6 takes the empty M5, so the M6 that was there is dropped.
        Record.Invoke(Activation, New Object() {ThisMonth.AddMonths(1)})
        Assert.Equal(CStr(ThisMonth.AddMonths(1).Month), Settings.M1Month)
        Assert.Equal("1", Settings.M1Runs)
        Assert.Equal(CStr(ThisMonth.Month), Settings.M2Month)
        Assert.Equal("3", Settings.M2Runs)
        Assert.Equal("", Settings.M6Year)
    End Sub
End Class
