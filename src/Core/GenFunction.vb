Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Cylaza.Sysatro.CAS.Core
''' <summary>
''' Functions the CRM pages share: reading the credentials another page hands over, and the error log.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Decrypts a value handed over by another page: Base64 of AES-256-CBC with PKCS7 padding, whose
    ''' key is the SHA-256 and whose IV is the MD5 of the UTF-8 bytes of sKey. Returns UTF-8 text.
    ''' </summary>
    Public Function GetDecriptData(ByVal sData As String, ByVal sKey As String) As String
        Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(sKey)
        Dim cipher As Byte() = Convert.FromBase64String(sData)
        Using algorithm As Aes = Aes.Create(), sha As SHA256 = SHA256.Create(), hash As MD5 = MD5.Create()
            algorithm.Key = sha.ComputeHash(keyBytes)
            algorithm.IV = hash.ComputeHash(keyBytes)
            Return Encoding.UTF8.GetString(algorithm.CreateDecryptor().TransformFinalBlock(cipher, 0, cipher.Length))
        End Using
    End Function

    ''' <summary>
    ''' Appends a dated entry to App_Data/ErrorLog.txt under the application's folder, creating it
    ''' when missing.
    ''' </summary>
    Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sDetail1 As String, ByVal sDetail2 As String)
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data")
        Directory.CreateDirectory(folder)
        File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMessage & vbCrLf &
                           ex.GetType().FullName & vbCrLf & ex.StackTrace & vbCrLf & sDetail1 & " " & sDetail2 & vbCrLf & vbCrLf)
    End Sub

End Class
End Namespace
