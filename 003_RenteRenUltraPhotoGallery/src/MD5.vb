Imports System
Imports System.Text
Imports System.Security.Cryptography
Imports System.Globalization

Public Class MD5

   ' Each site has its own key, taken from its host GUID.
   Public Shared ReadOnly Property key() As Byte()
      Get
         ' SHA-256 gives 32 bytes and only the first 8 are kept, because DES takes a 64-bit key.
         ' The key is recomputed on every access, so EncryptString and DecryptString agree only
         ' while the host setting is unchanged.
         Return SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(DotNetNuke.Entities.Host.HostSettings.GetHostSetting("GUID"))).Take(8).ToArray()
      End Get
   End Property

   Public Shared Function EncryptString(ByVal sInputString As String) As String

      Dim byteInputString As Byte() = Encoding.UTF8.GetBytes(sInputString)

      Dim objDESCryptoServiceProvider As New DESCryptoServiceProvider()

      objDESCryptoServiceProvider.Key = key
      objDESCryptoServiceProvider.IV = objDESCryptoServiceProvider.Key

      Dim objICryptoTransform As ICryptoTransform = objDESCryptoServiceProvider.CreateEncryptor()

      ' With DES's default CBC mode and PKCS7 padding, the output is rounded up to whole 8-byte
      ' blocks. For example, a 2-byte input gives 8 bytes.
      Dim byteArrayOutputString As Byte() = objICryptoTransform.TransformFinalBlock(byteInputString, 0, byteInputString.Length)

      ' The result is hyphen-separated hex pairs such as "1A-2B-…", which is the exact format
      ' DecryptString splits on.
      Return BitConverter.ToString(byteArrayOutputString)

   End Function

   Public Shared Function DecryptString(ByVal sInputString As String) As String

      ' Empty or non-hex input makes Byte.Parse throw. A different key or altered bytes make the
      ' decryptor throw on the padding check.
      Dim arrInput As String() = sInputString.Split("-".ToCharArray())
      Dim byteInputString As Byte() = New Byte(arrInput.Length - 1) {}

      For i As Integer = 0 To arrInput.Length - 1
         byteInputString(i) = Byte.Parse(arrInput(i), NumberStyles.HexNumber)
      Next

      Dim objDESCryptoServiceProvider As New DESCryptoServiceProvider()

      objDESCryptoServiceProvider.Key = key
      objDESCryptoServiceProvider.IV = objDESCryptoServiceProvider.Key

      Dim objICryptoTransform As ICryptoTransform = objDESCryptoServiceProvider.CreateDecryptor()

      Dim byteArrayOutputString As Byte() = objICryptoTransform.TransformFinalBlock(byteInputString, 0, byteInputString.Length)

      Return Encoding.UTF8.GetString(byteArrayOutputString)
   End Function
End Class
