''' <summary>
''' Pins down the cipher: decryption reverses encryption, rotors 10 and 100001 agree, and "café"
''' passes through rotor 3 unchanged.
''' </summary>
Public Class Cipher_Tests

    <Fact>
    Public Sub Decrypt_Gives_Back_What_Encrypt_Hid()
        Dim Text As String = "Pass word_9 @Host:3306/{PEG}"
        Dim Hidden As String = Fr_Encrypt_Me(Text, 3)
        Assert.NotEqual(Text, Hidden)
        Assert.Equal(Text, Fr_Decrypt_me(Hidden, 3))
        Assert.Equal(Fr_Encrypt_Me(Text, 10), Fr_Encrypt_Me(Text, 100001))
        Assert.Equal("café", Fr_Encrypt_Me("café", 3))
    End Sub

End Class
