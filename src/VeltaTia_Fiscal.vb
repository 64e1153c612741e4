' The nested class Seguranca turns text into lowercase hex. It can encrypt the text under a
' Rijndael key made for that one call, or sign it with RSA over SHA-256 using a private key from
' the current user's personal certificate store. Obter_Assinatura_RSA first calls
' pr_LeCertificado, which finds the certificate by subject name and stores the certificate and its
' key in two fields. The signing step then reads the key from that field. Cria_Chave makes a new
' key and IV on each call, independent of the other methods.
Imports mshtml
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography.X509Certificates

<CLSCompliantAttribute(False)> Public Class VeltaTia_Fiscal


    ''' <summary>
    ''' Helpers that encrypt or sign text and return the result as lowercase hex.
    ''' </summary>
    Public Class Seguranca
        Public Enum enuXmlSignatureVersion
            XML_DSIG_VER_1_0_2 = 0
            XML_DSIG_VER_1_1 = 1
        End Enum
        Public Enum enuRSACryptoServiceProviderProperties
            PERSIST_KEY_IN_CSP = 2
        End Enum
        Public Function Obter_Assinatura_AES(ByVal Texto As String) As String
            Dim BufAssinatura() As Byte = System.Text.Encoding.UTF8.GetBytes(Texto)

            ' RijndaelManaged defaults to a 256-bit key, 128-bit blocks, CBC and PKCS7 padding, so
            ' the output fills whole 16-byte blocks. 5 bytes of text give 16 bytes (32 hex
            ' characters), and 16 bytes give 32. The key and IV are neither returned nor kept, so
            ' each call gives different hex for the same text.
            Dim Chave_Criacao As New System.Security.Cryptography.RijndaelManaged
            Chave_Criacao.GenerateIV()
            Chave_Criacao.GenerateKey()

            Dim ms As New MemoryStream()
            Dim encStream As New System.Security.Cryptography.CryptoStream(ms, Chave_Criacao.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)
            encStream.Write(BufAssinatura, 0, BufAssinatura.Length)
            ' FlushFinalBlock writes the padded last block into ms. Reading ms before this call
            ' would miss that block.
            encStream.FlushFinalBlock()

            Return Convert_Array_String(ms.ToArray())
        End Function
        Public Function Cria_Chave(ByVal Tipo_Chave As Byte) As Byte()
            Dim Chave_Pro_Criptografia As System.Security.Cryptography.RijndaelManaged
            Chave_Pro_Criptografia = New System.Security.Cryptography.RijndaelManaged

            Chave_Pro_Criptografia.GenerateIV()
            Chave_Pro_Criptografia.GenerateKey()

            If Tipo_Chave = 1 Then
                ' Type 1 returns the IV followed by the key, which is 16 + 32 = 48 bytes with the
                ' defaults. Type 2 returns the IV and type 3 the key, and any other value returns
                ' Nothing. Each call makes a fresh pair, so an IV from one call does not belong
                ' with a key from another.
                Dim Array_Temp_Chave(Chave_Pro_Criptografia.Key.Length + Chave_Pro_Criptografia.IV.Length - 1) As Byte
                Array.Copy(Chave_Pro_Criptografia.IV, Array_Temp_Chave, Chave_Pro_Criptografia.IV.Length)
                Array.Copy(Chave_Pro_Criptografia.Key, 0, Array_Temp_Chave, Chave_Pro_Criptografia.IV.Length, Chave_Pro_Criptografia.Key.Length)
                Return Array_Temp_Chave
            ElseIf Tipo_Chave = 2 Then
                Return Chave_Pro_Criptografia.IV
            ElseIf Tipo_Chave = 3 Then
                Return Chave_Pro_Criptografia.Key
            End If
        End Function
        Public Function Obter_Assinatura_RSA(ByVal Texto As String, ByVal Alias_Certif_Pessoal As String) As String
            ' An empty alias, or no matching valid certificate, yields an empty string rather than
            ' an exception.
            If pr_LeCertificado(Alias_Certif_Pessoal) = False Then
                Return ""
            Else
                Dim ENC = New System.Text.UTF8Encoding()
                Dim data() As Byte = ENC.GetBytes(Texto)
                ' Signed with the certificate's private key (PKCS#1 v1.5 over SHA-256), so only its
                ' holder can produce it, anyone with the certificate can check it, and the text may
                ' be of any length.
                Dim Assinatura As Byte() = pr_Chave_Pra_Assinatura.SignData(data, System.Security.Cryptography.HashAlgorithmName.SHA256, System.Security.Cryptography.RSASignaturePadding.Pkcs1)

                Return Convert_Array_String(Assinatura)
            End If
        End Function
        Private Function Convert_Array_String(ByVal Array_Bytes() As Byte) As String
            Dim x As Integer
            Dim Texto_Convertido As String = ""
            ' Each byte becomes two lowercase hex characters, for example bytes &H0A, &HFF give
            ' "0aff".
            For x = 0 To Array_Bytes.Length - 1
                Texto_Convertido += Array_Bytes(x).ToString("X2").ToLower
            Next
            Return Texto_Convertido
        End Function
        ''' <summary>
        ''' This field is set by pr_LeCertificado and kept after the call, so it holds the key of
        ''' the last certificate found. A later failed lookup leaves it unchanged.
        ''' </summary>
        Private pr_Chave_Pra_Assinatura As System.Security.Cryptography.RSA
        Private pr_Certificado_X509_Pessoal As System.Security.Cryptography.X509Certificates.X509Certificate2
        Private Function pr_LeCertificado(ByVal Alias_Certif_Pessoal As String) As Boolean
            If Alias_Certif_Pessoal.Length > 0 Then
                Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                Dim certCollection As X509Certificate2Collection
                ' OpenExistingOnly makes Open throw when the store does not exist, instead of
                ' creating it.
                store.Open(OpenFlags.ReadOnly Or OpenFlags.OpenExistingOnly)
                ' Pesquisa os certificados no armazenador do usuário atual
                certCollection = store.Certificates.Find(X509FindType.FindBySubjectName, Alias_Certif_Pessoal, True)
                ' With validOnly True, only certificates that pass validation are kept.
                ' FindBySubjectName matches any subject containing the alias, so when several
                ' match, the first in the collection is used.
                If certCollection.Count > 0 Then
                    pr_Certificado_X509_Pessoal = certCollection(0)
                    ' Inicializar com os dados do Certificado
                    ' The certificate's private key, which signs; Nothing when the certificate has none.
                    pr_Chave_Pra_Assinatura = pr_Certificado_X509_Pessoal.GetRSAPrivateKey()
                    store.Close()
                    Return True
                Else
                    store.Close()
                    Return False
                End If
            Else
                Return False
            End If
        End Function

    End Class
End Class
