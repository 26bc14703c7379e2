''' <summary>
''' Does the host program's part: ActivationExample [app folder] [menu]
''' </summary>
Module ActivationExample
    Sub Main(ByVal Args() As String)
        ' The word "menu" anywhere in the arguments makes the start-up check run with IsFromMenu
        ' True.
        Dim IsFromMenu As Boolean = Array.IndexOf(Args, "menu") >= 0
        ' The first argument is the app folder only when it isn't "menu". With no arguments, or
        ' with "menu" first, the executable's own folder is used.
        Dim AppFolder As String = If(Args.Length > 0 AndAlso Args(0) <> "menu", Args(0), AppDomain.CurrentDomain.BaseDirectory)
        Dim Activation As New clsActivation(AppFolder, "PSettings.ini")
        Dim DblCheckStatus As clsActivation.ActivationResultStatus
        Dim DblCheckMsg As String = ""

        ' Product info has to be read before any status check can run, so a failure ends the
        ' program here.
        If Not Activation.InitializeProductInfo() Then
            Console.WriteLine("InitializeProductInfo failed.")
            Exit Sub
        End If
        Console.WriteLine("Product: " & Activation.MyProdInfo.ProductTitle & ", edition: " & Activation.CurProdEditionName)

        Console.WriteLine("Start-up status: " & Activation.CheckActivationStatus(IsFromMenu).ToString)

        ' The handler only stores the status and message of the re-check. They are printed after
        ' the thread has been joined.
        AddHandler Activation.DblCheckActStatusComplete, Sub(Status, Msg)
                                                             DblCheckStatus = Status
                                                             DblCheckMsg = Msg
                                                         End Sub
        Activation.DblCheckActivationStatus()
        ' This waits for the re-check thread to end before the values set by the handler are read.
        Activation.DblCheckActStatusThread.Join()
        Console.WriteLine("Re-check status: " & DblCheckStatus.ToString & ", message: " & DblCheckMsg)
    End Sub
End Module
