Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of the short texts the program stores: passwords in user profiles,
''' connection settings, domain settings, report passwords. The result is Base64 text, so it can be
''' written in a database column, an XML settings file or a worksheet cell.
''' The same text and password always give the same result (the key and the initialisation vector
''' both come from the password), because some callers derive a value once and derive it again later
''' to compare or to open a file with it.
''' </summary>
Public NotInheritable Class Crypto

    ''' <summary>
    ''' Used until Init sets the master password of the running program.
    ''' </summary>
    Private Const DefaultMasterPassword As String = "LorsaTro.Common.Crypto"
    Private Shared ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("LorsaTro.Common.Salt")
    Private Shared _masterPassword As String = DefaultMasterPassword
    Private Shared ReadOnly _lock As New Object

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Sets the master password used by EncryptData and DecryptData when no password is given.
    ''' Nothing or an empty text goes back to the built-in one.
    ''' </summary>
    Public Shared Sub Init(masterPassword As String)
        SyncLock _lock
            _masterPassword = If(String.IsNullOrEmpty(masterPassword), DefaultMasterPassword, masterPassword)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Nothing and "" give "".
    ''' </summary>
    Public Shared Function EncryptData(plainText As String) As String
        Return EncryptData(plainText, CurrentPassword())
    End Function

    Public Shared Function EncryptData(plainText As String, password As String) As String
        If String.IsNullOrEmpty(plainText) Then Return ""
        Using algorithm = CreateAlgorithm(password)
            Using encryptor = algorithm.CreateEncryptor()
                Dim plainBytes As Byte() = Encoding.UTF8.GetBytes(plainText)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(plainBytes, 0, plainBytes.Length))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Nothing and "" give "". A text that was not produced by EncryptData with the same password
    ''' throws a FormatException or a CryptographicException.
    ''' </summary>
    Public Shared Function DecryptData(encryptedText As String) As String
        Return DecryptData(encryptedText, CurrentPassword())
    End Function

    Public Shared Function DecryptData(encryptedText As String, password As String) As String
        If String.IsNullOrEmpty(encryptedText) Then Return ""
        Using algorithm = CreateAlgorithm(password)
            Using decryptor = algorithm.CreateDecryptor()
                Dim cipherBytes As Byte() = Convert.FromBase64String(encryptedText)
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length))
            End Using
        End Using
    End Function

    Private Shared Function CurrentPassword() As String
        SyncLock _lock
            Return _masterPassword
        End SyncLock
    End Function

    Private Shared Function CreateAlgorithm(password As String) As SymmetricAlgorithm
        Dim algorithm As SymmetricAlgorithm = Aes.Create()
        Using derivation As New Rfc2898DeriveBytes(If(password, ""), Salt, 1000)
            algorithm.Key = derivation.GetBytes(32)
            algorithm.IV = derivation.GetBytes(16)
        End Using
        algorithm.Mode = CipherMode.CBC
        algorithm.Padding = PaddingMode.PKCS7
        Return algorithm
    End Function
End Class
