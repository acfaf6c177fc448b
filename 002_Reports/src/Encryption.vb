Imports System.Security.Cryptography
Imports System.Text

' The symmetric encryption that Common.Encrypt and Common.Decrypt use for licence keys.
' Every program links this file with Common.vb, so its namespace is fixed whatever the project's root namespace.
Namespace Global.Reports.encryption

    ''' <summary>
    ''' Rijndael in CBC mode with PKCS7 padding; the Provider argument is not read. The IV belongs
    ''' to the instance, so decrypting needs the IV that encrypting used. Instances built with the
    ''' default vector all share one, while GenerateIV gives each other instance a random one.
    ''' </summary>
    Public Class Symmetric

        Public Enum Provider
            Rijndael
        End Enum

        Private ReadOnly mAlgorithm As SymmetricAlgorithm

        Public Sub New(ByVal Provider As Provider, ByVal UseDefaultInitializationVector As Boolean)
            mAlgorithm = New RijndaelManaged()
            mAlgorithm.Mode = CipherMode.CBC
            mAlgorithm.Padding = PaddingMode.PKCS7
            If UseDefaultInitializationVector Then
                ' Sixteen bytes, Rijndael's default block size, so equal text and password always
                ' give equal output.
                mAlgorithm.IV = New Byte() {83, 14, 201, 7, 162, 58, 240, 99, 31, 176, 5, 121, 224, 67, 140, 18}
            Else
                mAlgorithm.GenerateIV()
            End If
        End Sub

        Public Function Encrypt(ByVal DataToEncrypt As Data, ByVal Password As Data) As Data
            ' TransformFinalBlock pads and encrypts the whole input at once: 5 bytes become 16,
            ' and 16 bytes become 32.
            Using Transform As ICryptoTransform = mAlgorithm.CreateEncryptor(MakeKey(Password), mAlgorithm.IV)
                Return New Data(Transform.TransformFinalBlock(DataToEncrypt.Bytes, 0, DataToEncrypt.Bytes.Length))
            End Using
        End Function

        Public Function Decrypt(ByVal EncryptedData As Data, ByVal Password As Data) As Data
            Using Transform As ICryptoTransform = mAlgorithm.CreateDecryptor(MakeKey(Password), mAlgorithm.IV)
                Return New Data(Transform.TransformFinalBlock(EncryptedData.Bytes, 0, EncryptedData.Bytes.Length))
            End Using
        End Function

        ' The password's bytes, repeated to fill the smallest key size they fit.
        Private Function MakeKey(ByVal Password As Data) As Byte()
            ' Sizes step 16, 24, 32. A 10-byte password gives a 16-byte key (bytes 0-9, then 0-5
            ' again), a 20-byte one gives 24 bytes, and anything over 32 is cut to its first 32.
            ' An empty password divides by zero in the Mod.
            Dim Size As Integer = 16
            Do While Size < Password.Bytes.Length AndAlso Size < 32
                Size += 8
            Loop
            Dim Key(Size - 1) As Byte
            For i As Integer = 0 To Size - 1
                Key(i) = Password.Bytes(i Mod Password.Bytes.Length)
            Next
            Return Key
        End Function
    End Class

    Public Class Data
        Friend Bytes As Byte() = New Byte() {}

        Public Sub New()
        End Sub

        Public Sub New(ByVal Text As String)
            Bytes = Encoding.UTF8.GetBytes(Text)
        End Sub

        Friend Sub New(ByVal Value As Byte())
            Bytes = Value
        End Sub

        ' Two hex digits a byte; malformed text throws.
        Public Property Hex() As String
            Get
                Return ToHex()
            End Get
            Set(ByVal Value As String)
                ' For example "AB01" gives &HAB, &H01; a pair that is not hex makes Convert.ToByte
                ' throw FormatException.
                If Value.Length Mod 2 <> 0 Then Throw New FormatException("Hex text must have two digits a byte.")
                Dim Result(Value.Length \ 2 - 1) As Byte
                For i As Integer = 0 To Result.Length - 1
                    Result(i) = Convert.ToByte(Value.Substring(i * 2, 2), 16)
                Next
                Bytes = Result
            End Set
        End Property

        Public Function ToHex() As String
            Return BitConverter.ToString(Bytes).Replace("-", "")
        End Function

        Public Overrides Function ToString() As String
            ' Decodes the bytes as UTF-8, which suits text but not ciphertext; use Hex for
            ' encrypted data.
            Return Encoding.UTF8.GetString(Bytes)
        End Function
    End Class

End Namespace
