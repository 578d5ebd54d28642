' Placeholder: AES256_Decrypt no descifra nada y siempre devuelve una cadena vacía.
Public Class CLS_Encryption

    Public Shared Function AES256_Decrypt(cipherText As String) As String
        Return ""
    End Function

End Class
