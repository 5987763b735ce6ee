Imports System.Security.Cryptography
Imports System.Text

Namespace Cryptography
    ''' <summary>
    ''' Bytes with text (UTF-8), hex and Base64 views.
    ''' </summary>
    Public Class Data
        Public Property Bytes As Byte() = {}

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Sub New(bytes As Byte())
            Me.Bytes = bytes
        End Sub

        Public Property Text As String
            Get
                Return Encoding.UTF8.GetString(Bytes)
            End Get
            Set(value As String)
                Bytes = Encoding.UTF8.GetBytes(If(value, ""))
            End Set
        End Property

        Public Property Hex As String
            Get
                Return BitConverter.ToString(Bytes).Replace("-", "")
            End Get
            Set(value As String)
                Dim b(value.Length \ 2 - 1) As Byte
                For i = 0 To b.Length - 1
                    ' Text that is not hex gives no bytes, as data that does not decrypt does.
                    If Not Byte.TryParse(value.Substring(i * 2, 2), Globalization.NumberStyles.AllowHexSpecifier, Nothing, b(i)) Then b = {} : Exit For
                Next
                Bytes = b
            End Set
        End Property

        Public Property Base64 As String
            Get
                Return Convert.ToBase64String(Bytes)
            End Get
            Set(value As String)
                Bytes = Convert.FromBase64String(value)
            End Set
        End Property
    End Class

    Public Class Hash
        Public Enum Provider
            SHA1
        End Enum

        Private ReadOnly m_Provider As Provider

        Public Sub New(p As Provider)
            m_Provider = p
        End Sub

        Public Function Calculate(d As Data) As Data
            Using h = System.Security.Cryptography.SHA1.Create()
                Return New Data(h.ComputeHash(d.Bytes))
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Symmetric encryption in CBC mode with PKCS7 padding. The key is derived from Key's bytes by
    ''' SHA-256; with the default initialization vector the IV is derived the same way, so equal
    ''' input gives equal output.
    ''' </summary>
    Public Class Symmetric
        Public Enum Provider
            TripleDES
        End Enum

        Private ReadOnly m_Provider As Provider
        Private ReadOnly m_UseDefaultInitializationVector As Boolean

        Public ReadOnly Property Key As New Data()

        Public Sub New(p As Provider, useDefaultInitializationVector As Boolean)
            m_Provider = p
            m_UseDefaultInitializationVector = useDefaultInitializationVector
        End Sub

        Private Function CreateAlgorithm(iv As Byte()) As SymmetricAlgorithm
            Dim alg = System.Security.Cryptography.TripleDES.Create()
            Using sha = SHA256.Create()
                Dim k = sha.ComputeHash(Key.Bytes)
                alg.Key = k.Take(24).ToArray()
                alg.IV = If(iv, k.Skip(24).Take(8).ToArray())
            End Using
            Return alg
        End Function

        Public Function Encrypt(d As Data) As Data
            Dim iv As Byte() = Nothing
            If Not m_UseDefaultInitializationVector Then
                iv = New Byte(7) {}
                Using rng = RandomNumberGenerator.Create()
                    rng.GetBytes(iv)
                End Using
            End If
            Using alg = CreateAlgorithm(iv), enc = alg.CreateEncryptor()
                Dim c = enc.TransformFinalBlock(d.Bytes, 0, d.Bytes.Length)
                Return New Data(If(iv Is Nothing, c, iv.Concat(c).ToArray()))
            End Using
        End Function

        Public Function Decrypt(d As Data) As Data
            Dim iv As Byte() = Nothing
            Dim c = d.Bytes
            If Not m_UseDefaultInitializationVector Then
                iv = c.Take(8).ToArray()
                c = c.Skip(8).ToArray()
            End If
            Try
                Using alg = CreateAlgorithm(iv), dec = alg.CreateDecryptor()
                    Return New Data(dec.TransformFinalBlock(c, 0, c.Length))
                End Using
            Catch ex As Exception
                ' Data that this key did not encrypt gives no bytes, so a stored setting that does
                ' not decrypt reads as empty instead of failing inside the caller's check.
                Return New Data()
            End Try
        End Function

        Private Const QuickKey As String = "AlreLor.Cryptography.Symmetric.Quick"

        ''' <summary>
        ''' Encrypts text to Base64; the plain text carries a short SHA-1 check so that QuickDecrypt
        ''' can tell its own output from other input.
        ''' </summary>
        Public Shared Function QuickEncrypt(text As String) As String
            If String.IsNullOrEmpty(text) Then Return ""
            Dim s As New Symmetric(Provider.TripleDES, False)
            s.Key.Text = QuickKey
            Return s.Encrypt(New Data(QuickCheck(text) & text)).Base64
        End Function

        ''' <summary>
        ''' Reverses QuickEncrypt. Input that QuickEncrypt did not make gives an empty string.
        ''' </summary>
        Public Shared Function QuickDecrypt(text As String) As String
            If String.IsNullOrEmpty(text) Then Return ""
            Try
                Dim s As New Symmetric(Provider.TripleDES, False)
                s.Key.Text = QuickKey
                Dim d As New Data()
                d.Base64 = text
                Dim plain = s.Decrypt(d).Text
                If plain.Length >= 8 AndAlso plain.Substring(0, 8) = QuickCheck(plain.Substring(8)) Then Return plain.Substring(8)
            Catch ex As Exception
            End Try
            Return ""
        End Function

        Private Shared Function QuickCheck(text As String) As String
            Return New Hash(Hash.Provider.SHA1).Calculate(New Data(text)).Hex.Substring(0, 8)
        End Function
    End Class
End Namespace
