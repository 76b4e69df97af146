Imports System
Imports System.Text
Imports System.Security.Cryptography

Namespace SYMENIAUtilities
Public Class SYMENIASecurityEncript

    Const PASSWORD_KEY As String = "PASSWORD_KEY_PLACEHOLDER"

    Public Shared Function EncryptKey(ByVal strFull As String, ByVal fEncrypt As Boolean) As String
        If strFull = "" Then Return ""
        Dim i As Integer, iKey As Integer, iTemp As Integer, L_strRet As String = ""
        If fEncrypt Then
            Randomize()
            iKey = Len(PASSWORD_KEY) * Rnd() + 1
            iTemp = iKey + Asc(Left(PASSWORD_KEY, 1))
            If iTemp > 255 Then iTemp -= 255
            Dim h As String = Chr(iTemp)
            For i = 1 To Len(strFull)
                iKey += 1
                If iKey > Len(PASSWORD_KEY) Then iKey = 1
                iTemp = Asc(Mid(strFull, i, 1)) + Asc(Mid(PASSWORD_KEY, iKey, 1))
                If iTemp > 255 Then iTemp -= 255
                If CInt(Len(strFull) / 2) + 1 = i Then
                    L_strRet &= h
                End If
                L_strRet &= Chr(iTemp)
            Next i
        Else
            iKey = Asc(Mid(strFull, CInt((Len(strFull) - 1) / 2) + 1, 1)) - Asc(Left(PASSWORD_KEY, 1))
            If iKey < 0 Then iKey += 255
            For i = 1 To Len(strFull)
                iKey += 1
                If iKey > Len(PASSWORD_KEY) Then iKey = 1
                iTemp = Asc(Mid(strFull, i, 1)) - Asc(Mid(PASSWORD_KEY, iKey, 1))
                If iTemp <= 0 Then iTemp += 255
                If i = CInt((Len(strFull) - 1) / 2) + 1 Then
                    iKey -= 1
                Else
                    L_strRet &= Chr(iTemp)
                End If
            Next i
        End If
        Return L_strRet
    End Function

    ''' <summary>
    ''' Computes a hash value of the specified plain text value and
    ''' returns a string
    ''' </summary>
    Public Shared Function ComputeHash(ByVal plainText As String, ByVal hashAlgorithm As String, _
                             ByVal saltBytes() As Byte) As String

        ' If salt is not specified, generate it on the fly.
        If (saltBytes Is Nothing) Then

            ' salt size must be between 0 and 8 bytes
            Dim minSaltSize As Integer = 4
            Dim maxSaltSize As Integer = 8

            ' Generate a random number for the size of the salt.
            Dim random As Random = New Random()
            Dim saltSize As Integer = random.Next(minSaltSize, maxSaltSize)

            ' Allocate a byte array, which will hold the salt.
            saltBytes = New Byte((saltSize) - 1) {}

            ' Initialize a random number generator.
            Dim rng As RNGCryptoServiceProvider = New RNGCryptoServiceProvider

            ' Fill the salt with cryptographically strong byte values.
            rng.GetNonZeroBytes(saltBytes)

        End If

        ' Convert plain text into a byte array.
        Dim plainTextBytes() As Byte = Encoding.UTF8.GetBytes(plainText)

        ' Allocate array, which will hold plain text and salt.
        Dim plainTextWithSaltBytes As Byte() = _
             New Byte((plainTextBytes.Length + saltBytes.Length) - 1) {}

        ' Copy plain text bytes into resulting array.
        Dim i As Integer
        For i = 0 To plainTextBytes.Length - 1
            plainTextWithSaltBytes(i) = plainTextBytes(i)
        Next i

        ' Append salt bytes to the resulting array.
        For i = 0 To saltBytes.Length - 1
            plainTextWithSaltBytes((plainTextBytes.Length + i)) = saltBytes(i)
        Next i

        ' Because we support multiple hashing algorithms, we must define
        ' hash object as a common (abstract) base class. We will specify the
        ' actual hashing algorithm class later during object creation. 
        Dim hash As HashAlgorithm

        ' Make sure hashing algorithm name is specified.
        If (hashAlgorithm Is Nothing) Then
            hashAlgorithm = ""
        End If

        ' Initialize appropriate hashing algorithm class.
        Select Case hashAlgorithm.ToUpper
            Case "SHA1"
                hash = New SHA1Managed
            Case "SHA256"
                hash = New SHA256Managed
            Case "SHA384"
                hash = New SHA384Managed
            Case "SHA512"
                hash = New SHA512Managed
            Case "MD5"
                hash = New MD5CryptoServiceProvider
            Case "SHA1CSP"
                hash = New SHA1CryptoServiceProvider
            Case Else
                hash = New SHA1CryptoServiceProvider
        End Select

        ' Compute hash value of our plain text with appended salt.
        Dim hashBytes() As Byte = hash.ComputeHash(plainTextWithSaltBytes)

        ' Create array which will hold hash and original salt bytes.
        Dim hashWithSaltBytes() As Byte = New Byte((hashBytes.Length + saltBytes.Length) - 1) {}

        ' Copy hash bytes into resulting array.
        For i = 0 To hashBytes.Length - 1
            hashWithSaltBytes(i) = hashBytes(i)
        Next i

        ' Append salt bytes to the result.
        For i = 0 To saltBytes.Length - 1
            hashWithSaltBytes((hashBytes.Length + i)) = saltBytes(i)
        Next i

        ' Convert result into BASE64 strings.
        Dim hashValue As String = Convert.ToBase64String(hashWithSaltBytes)

        ' Return the result.
        Return hashValue
    End Function

    ''' <summary>
    ''' Compares a hash of the specified plain text value to a given hash
    ''' value
    ''' </summary>
    ''' <param name="plainText">Plain text to be verified against the specified 
    ''' hash. The function does not check whether this parameter is null.</param>
    ''' <param name="hashAlgorithm">Name of the cryptographic algorithm.</param>
    ''' <param name="hashValue">Base64-encoded hashed value</param>
    ''' <returns>If computed hash of the specified plain text value equals to the
    ''' specified hash value, the function returns true; otherwise, the function
    ''' returns false.
    ''' <para>
    ''' This function does not check whether cryptographic algorithm name is valid.
    ''' If cryptographic algorithm name is not specified or contains invalid value, 
    ''' the function uses SHA1 as the default cryptographic algorithm.
    ''' </para></returns>
    Public Shared Function VerifyHash(ByVal plainText As String, ByVal hashAlgorithm As String, ByVal hashValue As String) As Boolean

        ' Convert base64-encoded hash value into a byte array.
        Dim hashWithSaltBytes As Byte()
        Try
            hashWithSaltBytes = System.Convert.FromBase64String(hashValue)
        Catch ex As Exception
            Return False
        End Try

        ' We must know size of hash (without salt).
        Dim hashSizeInBits As Integer, hashSizeInBytes As Integer

        ' Make sure that hashing algorithm name is specified.
        If (hashAlgorithm Is Nothing) Then
            hashAlgorithm = ""
        End If

        ' Size of hash is based on the specified algorithm.
        Select Case hashAlgorithm.ToUpper
            Case "SHA1"
                hashSizeInBits = 160
            Case "SHA256"
                hashSizeInBits = 256
            Case "SHA384"
                hashSizeInBits = 384
            Case "SHA512"
                hashSizeInBits = 512
            Case "MD5"
                hashSizeInBits = 128
            Case "SHA1CSP"
                hashSizeInBits = 160
            Case Else
                hashSizeInBits = 160
        End Select

        ' Convert size of hash from bits to bytes.
        hashSizeInBytes = (hashSizeInBits \ 8)

        ' Make sure that the specified hash value is long enough.
        If (hashWithSaltBytes.Length <= hashSizeInBytes + 1) Then Return False

        ' Allocate array to hold original salt bytes retrieved from hash.
        Dim saltBytes() As Byte = New Byte((hashWithSaltBytes.Length - hashSizeInBytes) - 1) {}

        ' Copy salt from the end of the hash to the new array.
        Dim i As Integer
        For i = 0 To saltBytes.Length - 1
            saltBytes(i) = hashWithSaltBytes((hashSizeInBytes + i))
        Next i

        ' Compute a new hash string.
        Dim expectedHashString As String = ComputeHash(plainText, _
                                    hashAlgorithm, saltBytes)

        ' If the computed hash matches the specified hash, 
        ' the plain text value must be correct.
        Return (hashValue = expectedHashString)

    End Function

    ''' <summary>
    ''' Checks that the encrypted key is corrected
    ''' </summary>
    Public Shared Function IsValidHash(ByVal hashValue As String) As Boolean

        ' Convert base64-encoded hash value into a byte array.
        Dim hashWithSaltBytes As Byte()
        Try
            hashWithSaltBytes = System.Convert.FromBase64String(hashValue)
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function

End Class
End Namespace
