' The one short example of IvyEN.IvyEncrypt.IvyEn: what a caller does with it.
Module Example

    Sub Main()
        Dim text As String = "Hello from SQL Pulse Rate"
        Dim ivy As New IvyEN.IvyEncrypt.IvyEn()
        ivy.PasswordKey = "pass phrase"
        Dim secret As String = ivy.Text2Encrypt(text)
        Console.WriteLine("encrypted with a password: " & secret)
        ' Text2Decrypt clears the password it used, so it is given again for each decryption.
        ivy.PasswordKey = "pass phrase"
        Console.WriteLine("decrypted: " & ivy.Text2Decrypt(secret))

        Dim keyed As New IvyEN.IvyEncrypt.IvyEn()
        keyed.PathToKeyFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.key")
        secret = keyed.Text2Encrypt(text)
        Console.WriteLine("encrypted with the key file: " & secret)
        Console.WriteLine("decrypted: " & keyed.Text2Decrypt(secret))

        Console.WriteLine("ReverseText: " & ivy.ReverseText(text))
        Console.WriteLine("MakeGUID: " & ivy.MakeGUID())
        Console.WriteLine("GenerateRandomPassword(16): " & ivy.GenerateRandomPassword(16))
        Console.WriteLine("GenerateRandomPassword(16, 1): " & ivy.GenerateRandomPassword(16, 1))

        Dim refused As String = ivy.Text2Encrypt("")
        Console.WriteLine("Text2Encrypt of an empty text: " & If(refused, "Nothing") & ", ErrorCode: " & ivy.ErrorCode)
    End Sub

End Module
