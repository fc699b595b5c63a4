Imports System.Security.Cryptography

Public Class Crypto

    ' Length (in bytes) of our derived password hashes and generated salt
    Private Const HASH_SIZE As Integer = 32

    ''' <summary>
    ''' Generate a salted PBKDF2 hash for the provided password.
    ''' </summary>
    ''' <param name="strPassword">Provided password</param>
    ''' <returns>Base64 string representation of the salt followed by the hash</returns>
    Public Shared Function GeneratePasswordHash(ByVal strPassword As String) As String

        ' A random salt and a slow derived hash, so a leaked stored hash can't be looked up or
        ' cheaply brute forced; the salt is stored in front of the hash in the same Base64 string
        Dim abytSalt As Byte() = GenerateSalt()

        ' Convert the output hash to a base64 password and return it
        Return Convert.ToBase64String(abytSalt.Concat(HashPassword(strPassword, abytSalt)).ToArray())

    End Function

    ''' <summary>
    ''' Function to perform a case sensitive password check against our password hash
    ''' </summary>
    ''' <param name="strPassword">String to verify</param>
    ''' <returns>True if the passowrd matches</returns>
    Public Shared Function VerifyPassword(strPassword As String) As Boolean

        ' Convert the input string to a byte array and compute the hash (Microsoft strings are Unicode, we don't want
        ' to use the BOM to store something which is not part of the clear text password so use UTF8 without BOM, 
        ' the hash should also be considered Base64 data when we use it so it's important not to intersperse role 
        ' clear text or random data which we might want for salting)
        Dim encEncoding As Text.UTF8Encoding = New Text.UTF8Encoding(False)
        Dim abytPassword As Byte() = encEncoding.GetBytes(strPassword)

        Dim abytHash As Byte()

        Using cpComputeHash As SHA1Managed = New SHA1Managed

            abytHash = cpComputeHash.ComputeHash(abytPassword)

        End Using

        ' Decode the stored base64 hash and compare it to the hash of the input
        Dim abytStoredHash As Byte()
        Try
            abytStoredHash = Convert.FromBase64String(If(Settings.SupervisorPasswordHash, String.Empty))
        Catch ex As FormatException
            Return False
        End Try

        ' A hash stored before salting is the bare SHA1 digest; anything else is salt then hash
        If abytStoredHash.Length > abytHash.Length Then
            abytHash = HashPassword(strPassword, abytStoredHash.Take(HASH_SIZE).ToArray())
            abytStoredHash = abytStoredHash.Skip(HASH_SIZE).ToArray()
        End If

        Return CompareHashes(abytHash, abytStoredHash)

    End Function

    ''' <summary>
    ''' Generate random salt
    ''' </summary>
    ''' <returns>Array of random salt</returns>
    Public Shared Function GenerateSalt() As Byte()

        ' Generate some random salt
        Dim abytSalt(HASH_SIZE - 1) As Byte

        Using cpRandom As RNGCryptoServiceProvider = New RNGCryptoServiceProvider

            cpRandom.GetBytes(abytSalt)

        End Using

        Return abytSalt

    End Function

    ''' <summary>
    ''' Generate a password hash using PBKDF2 with HMAC SHA1
    ''' </summary>
    ''' <param name="strPassword">Clear text password to hash</param>
    ''' <param name="abytSalt">Salt, min 8 bytes</param>
    ''' <returns>Hash to store</returns>
    Public Shared Function HashPassword(strPassword As String, abytSalt() As Byte) As Byte()

        If abytSalt.Length < 8 Then
            ' Fail, salt too short
            Return Nothing
        End If

        Using cpRandom As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(strPassword, abytSalt)

            ' Return the hash
            Return cpRandom.GetBytes(HASH_SIZE)

        End Using
    End Function

    ''' <summary>
    ''' Constant time hash comparison of two equal length byte arrays
    ''' </summary>
    ''' <param name="abytHash1">Array 1</param>
    ''' <param name="abytHash2">Array 2</param>
    ''' <returns>True if the bytes compare equal, false if not</returns>
    ''' <remarks>If the lengths of the two differ the result is false; only the common length is compared</remarks>
    Public Shared Function CompareHashes(abytHash1() As Byte, abytHash2() As Byte) As Boolean

        Dim intDifference As Integer
        Dim intIterator As Integer

        ' Different lengths give a non-zero difference, and we only walk the common length so we can't
        ' overrun either array
        intDifference = (abytHash1.Length Xor abytHash2.Length)

        For intIterator = 0 To Math.Min(abytHash1.Length, abytHash2.Length) - 1 Step 1

            ' Xor of each byte, any difference will result in a non-zero number
            intDifference = intDifference Or (abytHash1(intIterator) Xor abytHash2(intIterator))

        Next

        Return (intDifference = 0)

    End Function

End Class
