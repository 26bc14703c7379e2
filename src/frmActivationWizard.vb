''' <summary>
''' Activates the product through the product registration server with this computer's serial numbers.
''' </summary>
Public Class frmActivationWizard
    ''' <summary>
    ''' clsPiracy hashes this folder into the serial numbers, so the same product in a different
    ''' folder gets different numbers.
    ''' </summary>
    Public AppPath As String
    Public CurProdEditionName As String
    Public PSettingsINI As clsPSettingsINI
    ''' <summary>
    ''' This stays NonActivated unless the server answers Activated and the answer has been stored.
    ''' The caller reads it after the form has closed.
    ''' </summary>
    Public ActivationResult As clsActivation.ActivationResultStatus = clsActivation.ActivationResultStatus.NonActivated

    Private Sub frmActivationWizard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblTitle.Text = PSettingsINI.ProductTitle & " - " & CurProdEditionName
    End Sub

    Private Sub btnActivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnActivate.Click
        Try
            Dim Piracy As New clsPiracy
            Dim OnlineConnection As New clsOnlineActivationClient
            Dim QueryResult As New clsQueryResult
            Dim SerialNumbers As String

            Piracy.AppPath = AppPath
            ' The serial numbers come from this computer's name, AppPath, and the edition code and
            ' title held in the settings.
            SerialNumbers = Piracy.GetSerialNumbers(PSettingsINI.EditionCode, PSettingsINI.ProductTitle)
            ' The request is sent with DblCheck False and no run statistics. If the server can't
            ' be reached, the form stays open with a message and nothing is stored.
            If Not OnlineConnection.CheckActivation(txtProductKey.Text, PSettingsINI.ProductTitle, PSettingsINI.EditionCode, SerialNumbers, _
                                                    txtEmail.Text, txtFName.Text, txtSName.Text, False, "") Then
                lblStatus.Text = "The product registration server could not be reached. Please, check the connection and try again."
                Exit Sub
            End If

            QueryResult.PSettingsINI = PSettingsINI
            QueryResult.SerialNumbers = SerialNumbers
            QueryResult.ComputerName = My.Computer.Name
            QueryResult.UserEmail = txtEmail.Text
            QueryResult.UserFName = txtFName.Text
            QueryResult.UserSName = txtSName.Text
            ' An answer that isn't well-formed XML throws here, and the message is shown by the
            ' Catch below.
            QueryResult.xmlDoc.LoadXml(OnlineConnection.QueryResultXML)

            Select Case QueryResult.ProcessQResult
                Case "Activated"
                    ' A storing failure is thrown so that it reaches the Catch before
                    ' ActivationResult changes, which leaves it NonActivated.
                    If Not QueryResult.StoreServerInfo(False) Then Throw New Exception("Failed to store server information.")
                    ActivationResult = clsActivation.ActivationResultStatus.Activated
                    ' Only success closes the form. Every refusal keeps it open for another try.
                    Close()
                Case "ProdKeyNotExist"
                    lblStatus.Text = "The product key does not exist in the product registration server."
                Case "ProdEditionNotMatch"
                    lblStatus.Text = "Either product title or product edition does not match the license information under this product key."
                Case "LicNotAssigned"
                    lblStatus.Text = "No license has been assigned to this product key."
                ' Any other Result falls here, including an answer with no Result node, which
                ' ProcessQResult reads as "".
                Case Else
                    lblStatus.Text = "The product registration server did not activate this product key."
            End Select
        Catch ex As Exception
            ' Any exception's message is shown in the status label, and the form stays open.
            lblStatus.Text = ex.Message
        End Try
    End Sub
End Class
