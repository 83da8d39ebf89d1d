Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace Utils

''' <summary>
''' Encrypts and decrypts byte arrays and strings with Triple DES, using a key and IV held in shared
''' fields. Every call builds a new encryptor or decryptor from the current key and IV. So SetKey
''' and SetIV take effect on the next call, and the same values must be used for encryption and
''' decryption. Strings go from UTF-8 bytes to cipher bytes to Base64, and back again on decryption.
''' </summary>
Friend Class SecurityProvider

	Private Shared m_des As New TripleDESCryptoServiceProvider
	Private Shared m_utf8 As New UTF8Encoding
	' placeholder values: supply the real 24-byte key and 8-byte IV
	Private Shared m_key() As Byte = Encoding.UTF8.GetBytes("REPLACE_WITH_24_BYTE_KEY")
	Private Shared m_iv() As Byte = Encoding.UTF8.GetBytes("IV_PLACE")

	Public Shared WriteOnly Property SetKey() As Byte()
		Set(ByVal input As Byte())
			' Stored without checks; Triple DES accepts 16- or 24-byte keys with an 8-byte IV, and
			' other lengths fail when a transform is created.
			m_key = input
		End Set
	End Property

	Public Shared WriteOnly Property SetIV() As Byte()
		Set(ByVal input As Byte())
			m_iv = input
		End Set
	End Property

	Public Shared Function Encrypt(ByVal input As Byte()) As Byte()
		Return Transform(input, m_des.CreateEncryptor(m_key, m_iv))
	End Function

	Public Shared Function Decrypt(ByVal input As Byte()) As Byte()
		Return Transform(input, m_des.CreateDecryptor(m_key, m_iv))
	End Function

	Public Shared Function Encrypt(ByVal text As String) As String
		Dim buffer() As Byte = m_utf8.GetBytes(text)
		Dim buffer2() As Byte = Transform(buffer, m_des.CreateEncryptor(m_key, m_iv))
		Return Convert.ToBase64String(buffer2)
	End Function

	''' <summary>
	''' Any failure, such as invalid Base64, a different key or bad padding, returns "" instead of
	''' throwing, unlike the byte-array overloads.
	''' </summary>
	Public Shared Function Decrypt(ByVal text As String) As String
		Try
			Dim buffer() As Byte = Convert.FromBase64String(text)
			Dim buffer2() As Byte = Transform(buffer, m_des.CreateDecryptor(m_key, m_iv))
			Return m_utf8.GetString(buffer2)
		Catch ex As Exception
			Return ""
		End Try
	End Function

	Private Shared Function Transform(ByVal input() As Byte, ByVal CryptoTransform As ICryptoTransform) As Byte()
		' create the necessary streams
		Dim memStream As MemoryStream = New MemoryStream()
		Dim cryptStream As CryptoStream = New CryptoStream(memStream, CryptoTransform, CryptoStreamMode.Write)
		' transform the bytes as requested
		cryptStream.Write(input, 0, input.Length)
		' FlushFinalBlock adds padding when encrypting or removes it when decrypting; with the
		' default PKCS7 padding, 5 plaintext bytes encrypt to 8 and 8 bytes to 16.
		cryptStream.FlushFinalBlock()
		' Read the memory stream and convert it back into byte array
		memStream.Position = 0
		' Sized to the stream length; a zero-length result declares result(-1), which is an empty
		' array.
		Dim result(CInt(memStream.Length - 1)) As Byte
		memStream.Read(result, 0, result.Length)
		' close and release the streams
		memStream.Close()
		cryptStream.Close()
		' hand back the encrypted buffer
		Return result

	End Function
End Class

End Namespace
