Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the credentials the suite stores in its database (agent, FTP, SMTP and path logons,
''' server names, security SIDs) so that they can be read back with the same key index.
''' </summary>
Public Class SPICrypto
    Public Class Symmetric
        ''' <summary>Key indexes: 1 for logins, 2 for passwords, 3 for server names and SIDs.</summary>
        Public Enum SymKeys
            RegistryKey1 = 1
            RegistryKey2 = 2
        End Enum

        ''' <summary>Passed where a key index is expected, x10 is key index 10.</summary>
        Public Enum IterationEnum
            x10 = 10
        End Enum

        ' "*5" marks the current format: Base64 of IV (16 bytes of an HMAC-SHA256 over the plain
        ' text), AES-256-CBC text and the first 16 bytes of an HMAC-SHA256 over IV and text.
        Private Const FormatPrefix As String = "*5"
        Private Const MacLength As Integer = 16
        Private Shared ReadOnly KeyCache As New Dictionary(Of Integer, Byte())

        ''' <summary>Returns the encrypted form of Text. An empty value stays empty.</summary>
        Public Shared Function TranslateTo(ByVal Text As String, ByVal Key As Integer) As String
            If Len(Text) = 0 Then Return ""
            Dim KeyBytes As Byte() = KeyFor(Key)
            Using Aes As New AesManaged
                Aes.Key = KeyBytes.Take(32).ToArray
                Dim Plain As Byte() = Encoding.UTF8.GetBytes(Text)
                ' The IV comes from the text, so the same text gives the same value (callers compare
                ' stored values with TranslateTo of what was entered).
                Aes.IV = Mac(KeyBytes, Plain)
                Dim Cipher As Byte()
                Using Enc As ICryptoTransform = Aes.CreateEncryptor
                    Cipher = Enc.TransformFinalBlock(Plain, 0, Plain.Length)
                End Using
                Dim Body As Byte() = Aes.IV.Concat(Cipher).ToArray
                Return FormatPrefix & Convert.ToBase64String(Body.Concat(Mac(KeyBytes, Body)).ToArray)
            End Using
        End Function

        ''' <summary>
        ''' Returns the plain text of a value made by TranslateTo with the same Key. An empty value, a
        ''' value in another format, or one made with another key gives "".
        ''' </summary>
        Public Shared Function TranslateFrom(ByVal Text As String, ByVal Key As Integer) As String
            If Len(Text) = 0 OrElse Not Text.StartsWith(FormatPrefix) Then Return ""
            Try
                Dim All As Byte() = Convert.FromBase64String(Text.Substring(FormatPrefix.Length))
                If All.Length < 16 + 16 + MacLength Then Return ""
                Dim Body As Byte() = All.Take(All.Length - MacLength).ToArray
                Dim KeyBytes As Byte() = KeyFor(Key)
                If Not Mac(KeyBytes, Body).SequenceEqual(All.Skip(Body.Length)) Then Return ""
                Using Aes As New AesManaged
                    Aes.Key = KeyBytes.Take(32).ToArray
                    Aes.IV = Body.Take(16).ToArray
                    Using Dec As ICryptoTransform = Aes.CreateDecryptor
                        Return Encoding.UTF8.GetString(Dec.TransformFinalBlock(Body, 16, Body.Length - 16))
                    End Using
                End Using
            Catch ex As FormatException
                Return ""
            Catch ex As CryptographicException
                Return ""
            End Try
        End Function

        Private Shared Function Mac(ByVal KeyBytes As Byte(), ByVal Body As Byte()) As Byte()
            Using H As New HMACSHA256(KeyBytes.Skip(32).ToArray)
                Return H.ComputeHash(Body).Take(MacLength).ToArray
            End Using
        End Function

        ''' <summary>64 bytes per key index: 32 for AES and 32 for the HMAC.</summary>
        Private Shared Function KeyFor(ByVal Key As Integer) As Byte()
            SyncLock KeyCache
                Dim Result As Byte() = Nothing
                If Not KeyCache.TryGetValue(Key, Result) Then
                    Dim Salt As Byte() = Encoding.UTF8.GetBytes("SPICrypto.Symmetric." & Key.ToString)
                    Using Derive As New Rfc2898DeriveBytes("SPI stored credentials", Salt, 10000)
                        Result = Derive.GetBytes(64)
                    End Using
                    KeyCache.Add(Key, Result)
                End If
                Return Result
            End SyncLock
        End Function
    End Class
End Class
