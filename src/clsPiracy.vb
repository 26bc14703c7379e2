''' <summary>
''' Gives the serial numbers that bind the product to this computer and folder.
''' </summary>
Public Class clsPiracy
    Public AppPath As String

    ''' <summary>
    ''' SHA1 of the computer's name, the program's folder, the edition code and the product title, as XXXX-XXXX-XXXX-XXXX.
    ''' </summary>
    Public Function GetSerialNumbers(ByVal EditionCode As String, ByVal ProductTitle As String) As String
        Dim Hash() As Byte
        Using Sha As New SHA1CryptoServiceProvider
            Hash = Sha.ComputeHash(Encoding.UTF8.GetBytes(My.Computer.Name & "|" & AppPath & "|" & EditionCode & "|" & ProductTitle))
        End Using
        Dim Hex As String = BitConverter.ToString(Hash).Replace("-", "")
        Return Hex.Substring(0, 4) & "-" & Hex.Substring(4, 4) & "-" & Hex.Substring(8, 4) & "-" & Hex.Substring(12, 4)
    End Function
End Class
