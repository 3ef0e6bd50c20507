' Computes the SHA-1 hash of a file's contents, opening it read-only while letting others read and
' write it. On any error it shows the message in a box and returns Nothing.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Windows.Forms

Public Class Encryption
  Public Shared Function GetSHA1Hash(ByVal pathName As String) As Byte()
    Dim sha1Obj As New SHA1CryptoServiceProvider
    Dim Result As Byte() = Nothing
    Try
      Dim FS As New FileStream(pathName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

      Result = sha1Obj.ComputeHash(FS)
      FS.Close()

    Catch ex As Exception
      MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Try
    Return Result
  End Function
End Class
