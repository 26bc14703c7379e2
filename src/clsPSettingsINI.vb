''' <summary>
''' The product's settings file (PSettings.ini). The [Application] section stays plain; the values of the [Activation]
''' section are encrypted on disk (Encrypted=Yes) and are decrypted in place by DecryptPSINI while the program reads
''' and changes them, then encrypted again by EncryptPSINI.
''' </summary>
Public Class clsPSettingsINI
    Private Const AppSection As String = "Application"
    Private Const ActvSection As String = "Activation"
    ''' <summary>
    ''' This space-separated list names every [Activation] key that goes through encryption and
    ''' decryption. A key left out stays plain on disk. Each continued line ends in a space; without
    ''' it, two keys would run together into one name that matches nothing.
    ''' </summary>
    Private Const ActivationKeys As String = "SerialNumbers ProductKey UserEmail UserFName UserSName ComputerName GracePeriod " & _
        "GracePeriodLeft FirstRunDate LastRunDate DiffInDays SubsBased SubsExpDate TerminateAfterSubsExpiry AllowtoRun RunsTimeZone " & _
        "NoofRuns RunsUsed WarningPeriod WarningMsg FinalWarningMsg M1Month M1Year M1Runs M2Month M2Year M2Runs M3Month M3Year M3Runs " & _
        "M4Month M4Year M4Runs M5Month M5Year M5Runs M6Month M6Year M6Runs"
    ''' <summary>
    ''' This is the source of the encryption key. Changing it leaves files encrypted with the old
    ''' value unreadable, and DecryptPSINI then returns False.
    ''' </summary>
    Private Const PassPhrase As String = "SollaRex PSettings Activation"
    ''' <summary>
    ''' All dates in the file use this invariant format, with a four-digit year and a two-digit
    ''' month and day. A stored date in any other form makes GetDate throw.
    ''' </summary>
    Private Const DateFormat As String = "yyyy-MM-dd"

    ''' <summary>
    ''' ShowProgress updates this label if one is set. When it is Nothing, no progress is shown, as
    ''' in console or test use.
    ''' </summary>
    Public ProgLabel As Label
    Private m_FileName As String
    ''' <summary>
    ''' This is the file text exactly as DecryptPSINI found it. EncryptPSINI(False) writes it back
    ''' to undo every change made since. It stays Nothing until DecryptPSINI has read the file.
    ''' </summary>
    Private m_FileAsFound As String

    ''' <summary>
    ''' The constructor only joins the path. The file is not touched until a method or property is
    ''' used.
    ''' </summary>
    Public Sub New(ByVal AppPath As String, ByVal PiracyIniFileName As String)
        m_FileName = Path.Combine(AppPath, PiracyIniFileName)
    End Sub

    ''' <summary>
    ''' A missing file throws instead of returning False. The snapshot is taken before anything
    ''' changes. Any Encrypted value other than Yes, in any case and including a missing one, counts
    ''' as plain, so a second call changes nothing and returns True.
    ''' </summary>
    Public Function DecryptPSINI() As Boolean
        If Not File.Exists(m_FileName) Then
            Throw New FileNotFoundException("The settings file " & m_FileName & " was not found. Please, reinstall the product.", m_FileName)
        End If
        ShowProgress(" Reading settings...")
        m_FileAsFound = File.ReadAllText(m_FileName)
        If GetValue(AppSection, "Encrypted").ToUpper <> "YES" Then Return True

        Dim Keys() As String = ActivationKeys.Split(" "c)
        Dim Values(Keys.Length - 1) As String
        ' Every value is decrypted into Values before anything is written. One value that doesn't
        ' decode returns False and leaves the file exactly as it was.
        Try
            For i As Integer = 0 To Keys.Length - 1
                Values(i) = Crypt(GetValue(ActvSection, Keys(i)), False)
            Next
        Catch ex As Exception
            Return False
        End Try
        ' Each SetValue rewrites the whole file, so this loop reads and writes the file once for
        ' each key.
        For i As Integer = 0 To Keys.Length - 1
            SetValue(ActvSection, Keys(i), Values(i))
        Next
        ' The flag is set only after every value has been written in plain form.
        SetValue(AppSection, "Encrypted", "No")
        Return True
    End Function

    ''' <summary>
    ''' With SaveChanges False, the snapshot is restored, discarding every change since
    ''' DecryptPSINI. The file is then back in the state it was in when it was read, encrypted or
    ''' not.
    ''' </summary>
    Public Sub EncryptPSINI(ByVal SaveChanges As Boolean)
        If Not SaveChanges Then
            If m_FileAsFound IsNot Nothing Then File.WriteAllText(m_FileName, m_FileAsFound)
            Exit Sub
        End If
        ' A file already marked Yes is left alone, so values are never encrypted twice.
        If GetValue(AppSection, "Encrypted").ToUpper = "YES" Then Exit Sub
        ShowProgress(" Saving settings...")
        For Each Key As String In ActivationKeys.Split(" "c)
            ' Empty values are encrypted too and become non-empty text, because the padding always
            ' adds a block. This is why an encrypted value never equals its plain text.
            SetValue(ActvSection, Key, Crypt(GetValue(ActvSection, Key), True))
        Next
        ' The flag is set last, so it says Yes only after every key has been encrypted.
        SetValue(AppSection, "Encrypted", "Yes")
    End Sub

    ''' <summary>
    ''' An empty or Nothing VersionCode leaves the stored one as it is. The function returns False
    ''' when the title or edition code is empty, or when the code matches none of the four edition
    ''' codes. The values already read are still left in MyProdInfo in that case.
    ''' </summary>
    Public Function GetSetAppInfoInINI(ByVal VersionCode As String, ByRef MyProdInfo As clsActivation.ProdInfo, ByRef LastUpdateCheckDate As Date) As Boolean
        If Not String.IsNullOrEmpty(VersionCode) Then SetValue(AppSection, "VersionCode", VersionCode)

        MyProdInfo.ProductTitle = GetValue(AppSection, "ProductTitle")
        MyProdInfo.EditionCode = GetValue(AppSection, "EditionCode")
        MyProdInfo.AllEditionCode.Professional = GetValue(AppSection, "ProfessionalCode")
        MyProdInfo.AllEditionCode.Enterprise = GetValue(AppSection, "EnterpriseCode")
        MyProdInfo.AllEditionCode.Consultant = GetValue(AppSection, "ConsultantCode")
        MyProdInfo.AllEditionCode.ConsultantAuthor = GetValue(AppSection, "ConsultantAuthorCode")
        MyProdInfo.YearVersion = GetValue(AppSection, "YearVersion")
        ' Only "Yes", in any case, makes a demo version. An empty or missing value means False.
        MyProdInfo.IsDemoVersion = (GetValue(AppSection, "IsDemoVersion").ToUpper = "YES")
        MyProdInfo.ActiveProfiles = GetValue(AppSection, "ActiveProfiles")
        LastUpdateCheckDate = GetDate(AppSection, "LastUpdateCheckDate")

        If MyProdInfo.ProductTitle = "" Or MyProdInfo.EditionCode = "" Then Return False
        ' The stored codes are compared in this order and the first match wins. If
        ' ProfessionalCode and EnterpriseCode both held the same code, that code would give
        ' Professional.
        Select Case MyProdInfo.EditionCode
            Case MyProdInfo.AllEditionCode.Professional
                MyProdInfo.CurProdEdition = clsActivation.ProductEdition.Professional
            Case MyProdInfo.AllEditionCode.Enterprise
                MyProdInfo.CurProdEdition = clsActivation.ProductEdition.Enterprise
            Case MyProdInfo.AllEditionCode.Consultant
                MyProdInfo.CurProdEdition = clsActivation.ProductEdition.Consultant
            Case MyProdInfo.AllEditionCode.ConsultantAuthor
                MyProdInfo.CurProdEdition = clsActivation.ProductEdition.ConsultantAuthor
            ' An unknown code returns False without setting CurProdEdition.
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Properties don't cache anything: each get parses the file again, and each set rewrites it.
    ''' </summary>
    Public ReadOnly Property ProductTitle() As String
        Get
            Return GetValue(AppSection, "ProductTitle")
        End Get
    End Property

    Public ReadOnly Property EditionCode() As String
        Get
            Return GetValue(AppSection, "EditionCode")
        End Get
    End Property

    ''' <summary>
    ''' The grace period is only read here, and it comes back as text.
    ''' </summary>
    Public ReadOnly Property GracePeriod() As String
        Get
            Return GetValue(ActvSection, "GracePeriod")
        End Get
    End Property

    ''' <summary>
    ''' Val reads the leading number and gives 0 for empty or non-numeric text. For example, "12
    ''' days" gives 12 and "" gives 0.
    ''' </summary>
    Public Property GracePeriodLeft() As Integer
        Get
            Return CInt(Val(GetValue(ActvSection, "GracePeriodLeft")))
        End Get
        Set(ByVal value As Integer)
            SetValue(ActvSection, "GracePeriodLeft", CStr(value))
        End Set
    End Property

    Public Property DiffInDays() As Integer
        Get
            Return CInt(Val(GetValue(ActvSection, "DiffInDays")))
        End Get
        Set(ByVal value As Integer)
            SetValue(ActvSection, "DiffInDays", CStr(value))
        End Set
    End Property

    ''' <summary>
    ''' Date properties go through GetDate and SetDate, where Nothing maps to an empty value. Only
    ''' the day is kept, because the format has no time part.
    ''' </summary>
    Public Property FirstRunDate() As Date
        Get
            Return GetDate(ActvSection, "FirstRunDate")
        End Get
        Set(ByVal value As Date)
            SetDate(ActvSection, "FirstRunDate", value)
        End Set
    End Property

    Public Property LastRunDate() As Date
        Get
            Return GetDate(ActvSection, "LastRunDate")
        End Get
        Set(ByVal value As Date)
            SetDate(ActvSection, "LastRunDate", value)
        End Set
    End Property

    Public Property SubsExpDate() As Date
        Get
            Return GetDate(ActvSection, "SubsExpDate")
        End Get
        Set(ByVal value As Date)
            SetDate(ActvSection, "SubsExpDate", value)
        End Set
    End Property

    ''' <summary>
    ''' Text properties store what they are given, with Nothing stored as empty. GetValue trims on
    ''' reading, so surrounding spaces are not read back.
    ''' </summary>
    Public Property SerialNumbers() As String
        Get
            Return GetValue(ActvSection, "SerialNumbers")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "SerialNumbers", value)
        End Set
    End Property

    Public Property ProductKey() As String
        Get
            Return GetValue(ActvSection, "ProductKey")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "ProductKey", value)
        End Set
    End Property

    Public Property UserEmail() As String
        Get
            Return GetValue(ActvSection, "UserEmail")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "UserEmail", value)
        End Set
    End Property

    Public Property UserFName() As String
        Get
            Return GetValue(ActvSection, "UserFName")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "UserFName", value)
        End Set
    End Property

    Public Property UserSName() As String
        Get
            Return GetValue(ActvSection, "UserSName")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "UserSName", value)
        End Set
    End Property

    Public Property ComputerName() As String
        Get
            Return GetValue(ActvSection, "ComputerName")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "ComputerName", value)
        End Set
    End Property

    ''' <summary>
    ''' Flags such as SubsBased are stored as the text the server sent, for example Yes or No, with
    ''' no conversion.
    ''' </summary>
    Public Property SubsBased() As String
        Get
            Return GetValue(ActvSection, "SubsBased")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "SubsBased", value)
        End Set
    End Property

    Public Property TerminateAfterSubsExpiry() As String
        Get
            Return GetValue(ActvSection, "TerminateAfterSubsExpiry")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "TerminateAfterSubsExpiry", value)
        End Set
    End Property

    Public Property AllowtoRun() As String
        Get
            Return GetValue(ActvSection, "AllowtoRun")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "AllowtoRun", value)
        End Set
    End Property

    Public Property RunsTimeZone() As String
        Get
            Return GetValue(ActvSection, "RunsTimeZone")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "RunsTimeZone", value)
        End Set
    End Property

    ''' <summary>
    ''' Run counts are kept as text, and nothing here checks that they are numeric.
    ''' </summary>
    Public Property NoofRuns() As String
        Get
            Return GetValue(ActvSection, "NoofRuns")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "NoofRuns", value)
        End Set
    End Property

    Public Property RunsUsed() As String
        Get
            Return GetValue(ActvSection, "RunsUsed")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "RunsUsed", value)
        End Set
    End Property

    Public Property WarningPeriod() As String
        Get
            Return GetValue(ActvSection, "WarningPeriod")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "WarningPeriod", value)
        End Set
    End Property

    Public Property WarningMsg() As String
        Get
            Return GetValue(ActvSection, "WarningMsg")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "WarningMsg", value)
        End Set
    End Property

    Public Property FinalWarningMsg() As String
        Get
            Return GetValue(ActvSection, "FinalWarningMsg")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "FinalWarningMsg", value)
        End Set
    End Property

    ''' <summary>
    ''' RecordProgramRunStats reaches the M1 to M6 properties by name through CallByName. Their
    ''' names must stay in the Mn+Month, Year or Runs pattern.
    ''' </summary>
    Public Property M1Month() As String
        Get
            Return GetValue(ActvSection, "M1Month")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M1Month", value)
        End Set
    End Property

    Public Property M1Year() As String
        Get
            Return GetValue(ActvSection, "M1Year")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M1Year", value)
        End Set
    End Property

    Public Property M1Runs() As String
        Get
            Return GetValue(ActvSection, "M1Runs")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M1Runs", value)
        End Set
    End Property

    Public Property M2Month() As String
        Get
            Return GetValue(ActvSection, "M2Month")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M2Month", value)
        End Set
    End Property

    Public Property M2Year() As String
        Get
            Return GetValue(ActvSection, "M2Year")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M2Year", value)
        End Set
    End Property

    Public Property M2Runs() As String
        Get
            Return GetValue(ActvSection, "M2Runs")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M2Runs", value)
        End Set
    End Property

    Public Property M3Month() As String
        Get
            Return GetValue(ActvSection, "M3Month")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M3Month", value)
        End Set
    End Property

    Public Property M3Year() As String
        Get
            Return GetValue(ActvSection, "M3Year")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M3Year", value)
        End Set
    End Property

    Public Property M3Runs() As String
        Get
            Return GetValue(ActvSection, "M3Runs")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M3Runs", value)
        End Set
    End Property

    Public Property M4Month() As String
        Get
            Return GetValue(ActvSection, "M4Month")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M4Month", value)
        End Set
    End Property

    Public Property M4Year() As String
        Get
            Return GetValue(ActvSection, "M4Year")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M4Year", value)
        End Set
    End Property

    Public Property M4Runs() As String
        Get
            Return GetValue(ActvSection, "M4Runs")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M4Runs", value)
        End Set
    End Property

    Public Property M5Month() As String
        Get
            Return GetValue(ActvSection, "M5Month")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M5Month", value)
        End Set
    End Property

    Public Property M5Year() As String
        Get
            Return GetValue(ActvSection, "M5Year")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M5Year", value)
        End Set
    End Property

    Public Property M5Runs() As String
        Get
            Return GetValue(ActvSection, "M5Runs")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M5Runs", value)
        End Set
    End Property

    Public Property M6Month() As String
        Get
            Return GetValue(ActvSection, "M6Month")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M6Month", value)
        End Set
    End Property

    Public Property M6Year() As String
        Get
            Return GetValue(ActvSection, "M6Year")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M6Year", value)
        End Set
    End Property

    Public Property M6Runs() As String
        Get
            Return GetValue(ActvSection, "M6Runs")
        End Get
        Set(ByVal value As String)
            SetValue(ActvSection, "M6Runs", value)
        End Set
    End Property

    Private Function GetValue(ByVal Section As String, ByVal Key As String) As String
        ' Trim removes surrounding spaces. A missing file or key reads as empty.
        Return Trim(INIAcc.INIRead(m_FileName, Section, Key, ""))
    End Function

    Private Sub SetValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        ' Nothing is written as an empty value. Each call rewrites the whole file through
        ' INIWrite.
        INIAcc.INIWrite(m_FileName, Section, Key, If(Value, ""))
    End Sub

    'An empty date reads as Nothing, and Nothing is written as an empty date.
    Private Function GetDate(ByVal Section As String, ByVal Key As String) As Date
        Dim Value As String = GetValue(Section, Key)
        If Value = "" Then Return Nothing
        ' Any non-empty value that doesn't match DateFormat exactly throws FormatException.
        Return Date.ParseExact(Value, DateFormat, CultureInfo.InvariantCulture)
    End Function

    Private Sub SetDate(ByVal Section As String, ByVal Key As String, ByVal Value As Date)
        ' Comparing with Nothing means Date.MinValue, so that date is stored as empty and reads
        ' back as Nothing.
        SetValue(Section, Key, If(Value = Nothing, "", Value.ToString(DateFormat, CultureInfo.InvariantCulture)))
    End Sub

    Private Sub ShowProgress(ByVal Text As String)
        If ProgLabel IsNot Nothing Then
            ProgLabel.Text = Text
            ' Refresh repaints the label at once, so the text shows before the file work that
            ' follows.
            ProgLabel.Refresh()
        End If
    End Sub

    'TripleDES with a key drawn from the class's passphrase; Base64 in the file.
    Private Function Crypt(ByVal Value As String, ByVal Encrypt As Boolean) As String
        Using TDes As New TripleDESCryptoServiceProvider, Hash As New MD5CryptoServiceProvider
            ' The MD5 hash gives 16 bytes, which TripleDES takes as a two-part key. ECB mode makes
            ' equal plain values give equal cipher text.
            TDes.Key = Hash.ComputeHash(Encoding.UTF8.GetBytes(PassPhrase))
            TDes.Mode = CipherMode.ECB
            If Encrypt Then
                Dim Plain() As Byte = Encoding.UTF8.GetBytes(Value)
                Return Convert.ToBase64String(TDes.CreateEncryptor.TransformFinalBlock(Plain, 0, Plain.Length))
            End If
            ' Text that isn't valid Base64, or that doesn't decrypt with this key and padding,
            ' throws here. DecryptPSINI turns that exception into False.
            Dim Cipher() As Byte = Convert.FromBase64String(Value)
            Return Encoding.UTF8.GetString(TDes.CreateDecryptor.TransformFinalBlock(Cipher, 0, Cipher.Length))
        End Using
    End Function
End Class
