''' <summary>
''' Tells how many days of the evaluation period are left, or that it has ended.
''' </summary>
Public Class frmNagScreen
    Public MyProdInfo As clsActivation.ProdInfo
    Public DaysLeft As Integer

    Private Sub frmNagScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblMessage.Text = MyProdInfo.ProductTitle & " " & MyProdInfo.YearVersion & vbCrLf & vbCrLf
        If DaysLeft > 0 Then
            lblMessage.Text &= "You have " & DaysLeft & " days left of the evaluation period."
        Else
            lblMessage.Text &= "The evaluation period has ended. Please, activate the product."
        End If
    End Sub
End Class
