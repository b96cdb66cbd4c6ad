Imports libnodave
Imports System.IO
Imports System.IO.Ports


Public Class Form1
    Public PlcSerial As daveOSserialType, PlcInterface As daveInterface, PlcConnection As daveConnection
    Dim res As Integer
    Public connected As Boolean = False
    Public IPPLC As String = "192.168.0.100"
    Dim title As String = ""
    Public strpath As String = Directory.GetCurrentDirectory()
    Public sql_conn As New SQLite.SQLiteConnection
    Dim mes As String = ""
    Dim port As String = ""
    Dim cnt As Short = 0

    Public Function Ping(ByVal IP As String) As Boolean
        Dim Result As Boolean

        Try
            Result = My.Computer.Network.Ping(IP, 500)
        Catch ex As Exception
            Result = False
        End Try

        Ping = Result
    End Function

    Public Sub ConnectPLC()
        ' A 500 ms ping first keeps an unreachable controller from holding Load in the socket
        ' open.
        If Ping(IPPLC) = False Then
            connected = False
            Me.Text = title & "    PLC Status:  DisConnected " & IPPLC
            Exit Sub
        End If
        ' Port 102 is the ISO-on-TCP port that S7 controllers listen on. The same socket serves
        ' both read and write.
        PlcSerial.rfd = openSocket(102, IPPLC)
        PlcSerial.wfd = PlcSerial.rfd
        If (PlcSerial.rfd <= 0) Then
            connected = False
            Me.Text = title & "    PLC Status:  DisConnected " & IPPLC
            Exit Sub
        End If
        PlcInterface = New daveInterface(PlcSerial, "IF1", 0, daveProtoISOTCP, daveSpeed187k)
        PlcInterface.setTimeout(200)
        res = PlcInterface.initAdapter()
        If (res <> 0) Then
            connected = False
            closeSocket(PlcSerial.rfd)
            Me.Text = title & "    PLC Status:  DisConnected " & IPPLC
            Exit Sub
        End If
        PlcConnection = New daveConnection(PlcInterface, 0, 0, 0)
        res = PlcConnection.connectPLC()

        If (res <> 0) Then
            connected = False
            closeSocket(PlcSerial.rfd)
            Me.Text = title & "    PLC Status:  DisConnected " & IPPLC
        Else
            connected = True
            Me.Text = title & "    PLC Status:  Connected " & IPPLC
        End If
    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The caption is saved before any status is appended, so each status write rebuilds from
        ' it instead of stacking.
        title = Me.Text
        Dim ds_config As New DataSet
        ds_config.ReadXml(strpath & "\Config.xml")
        Dim sqldb As String = strpath & "\myDB.s3db"
        sql_conn = New SQLite.SQLiteConnection("Data Source=" & sqldb & ";Version=3;")
        mes = ds_config.Tables(0).Rows(0).Item("MES")
        lbWorkCenter.Text = ds_config.Tables(0).Rows(0).Item("MachineName")
        IPPLC = ds_config.Tables(0).Rows(0).Item("IPPLC")
        port = ds_config.Tables(0).Rows(0).Item("SCANNER")
        ' SCANNER holds only the port number, so 3 becomes COM3. If opening fails, the reader loop
        ' idles because IsOpen stays false.
        SerialPort1.PortName = "COM" & port
        Try
            SerialPort1.Open()
        Catch ex As Exception
            MsgBox("Connect to Scanner COM " & port & " Error")
        End Try
        ConnectPLC()

        Task.Run(Sub()
                     Dim str As String = ""
                     While Me.Visible = True

                         If SerialPort1.IsOpen Then
                             While SerialPort1.BytesToRead > 0 And Me.Visible = True
                                 Dim b = SerialPort1.ReadByte
                                 ' A carriage return ends a code and is not kept. The comparison
                                 ' with lbDefault is exact and case-sensitive.
                                 If b = 13 Then
                                     ' Invoke waits until the UI thread has run this block, so the
                                     ' label gets the whole code before str is cleared below. An
                                     ' asynchronous BeginInvoke would see str already emptied.
                                     Me.Invoke(Sub()
                                                   lbScanned.Text = str
                                                   If lbScanned.Text <> lbDefault.Text Then
                                                       lbScanned.BackColor = Color.Pink
                                                   Else
                                                       lbScanned.BackColor = Color.SkyBlue
                                                   End If
                                               End Sub)
                                     str = ""
                                 Else
                                     str &= Chr(b)
                                 End If
                             End While
                         End If
                         System.Threading.Thread.Sleep(100)
                     End While
                 End Sub)
        ' Import and display refresh run every 2 seconds while the form is visible; the Refresh
        ' button runs the same pair. A failed pass shows its error and the next pass tries again.
        Task.Run(Sub()
                     While Me.Visible = True
                         Try
                             ReadMES()
                             RefreshDB()
                         Catch ex As Exception
                             Me.Invoke(Sub()
                                           lbStatus.Text = Now.ToString("dd MMM HH:mm:ss") & vbCrLf & ex.Message
                                       End Sub)
                         End Try
                         System.Threading.Thread.Sleep(2000)
                     End While
                 End Sub)

    End Sub
    Sub RefreshDB()
        Dim dtItemcode As DataTable
        Dim daItemcode As New SQLite.SQLiteDataAdapter("select * from itemcode", sql_conn)
        dtItemcode = New DataTable
        daItemcode.Fill(dtItemcode)
        Me.Invoke(Sub()
                      ' Rows(0) throws when itemcode is empty, so the table needs one seeded row.
                      lbDefault.Text = dtItemcode.Rows(0).Item("itemcode")
                      ProcessOrderValue.Text = dtItemcode.Rows(0).Item("po")
                  End Sub)
    End Sub
    Sub ReadMES()
        Dim di As DirectoryInfo = New DirectoryInfo(mes)
        cnt = 0
        Try
            ' Oldest files first, so when several orders arrive the most recently written one is
            ' left in the database. GetFiles does not descend into the Processed subfolder.
            For Each file In di.GetFiles().OrderBy(Function(f) f.LastWriteTime)
                Try
                    Dim ds As New DataSet
                    ds.ReadXml(file.FullName)

                    ' These table indexes follow the order in which ReadXml infers tables from the
                    ' element nesting. A file with another structure throws here and stays in
                    ' place for the next pass.
                    Dim dt As DataTable = ds.Tables(2)
                    Dim po As String = dt.Rows(0)("ProcessOrderNumber").ToString
                    Dim wc As String = dt.Rows(0)("WorkCenter").ToString

                    Dim dtItem As DataTable = ds.Tables(3)
                    Dim itemcode As String = dtItem.Rows(0)(0).ToString
                    If wc = lbWorkCenter.Text Then
                        ' With no WHERE clause every row is overwritten, so the itemcode table
                        ' acts as one current-order record; RefreshDB reads only its first row.
                        ' Fill serves only to execute the statement.
                        Dim daItemcode As New SQLite.SQLiteDataAdapter("update itemcode set itemcode=@itemcode,po=@po", sql_conn)
                        daItemcode.SelectCommand.Parameters.AddWithValue("@itemcode", itemcode)
                        daItemcode.SelectCommand.Parameters.AddWithValue("@po", po)
                        daItemcode.Fill(New DataSet)
                        Me.Invoke(Sub()
                                      lbStatus.Text = "Update OK " & Now.ToString("dd MMM HH:mm:ss")
                                  End Sub)

                    End If
                    ' Files for other work centers are moved too, so each file is read only once.
                    ' The timestamp prefix keeps same-named drops apart. The Processed folder must
                    ' already exist.
                    System.IO.File.Move(file.FullName, mes & "\Processed\" & Now.ToString("yyyyMMdd_HHmmss") & "_" & file.Name)
                    Me.Invoke(Sub()
                                  lbStatus.Text = Now.ToString("dd MMM HH:mm:ss") & vbCrLf & "OK " & file.FullName
                              End Sub)

                Catch ex As Exception
                    Me.Invoke(Sub()
                                  lbStatus.Text = Now.ToString("dd MMM HH:mm:ss") & vbCrLf & ex.Message
                              End Sub)

                End Try
                ' cnt is reset at the start of each pass; the loop stops once it passes 10.
                cnt += 1
                If cnt > 10 Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            Me.Invoke(Sub()
                          lbStatus.Text = Now.ToString("dd MMM HH:mm:ss") & vbCrLf & ex.Message
                      End Sub)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses Encrypt. The passphrase, salt, iteration count and initial vector must match the
    ''' ones used to encrypt.
    ''' </summary>
    Public Function Decrypt(cipherText As String, passPhrase As String, saltvalue As String) As String
        Dim passwordIterations As Integer = 2
        Dim initialVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256
        Dim InitialVectorBytes As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(initialVector)
        Dim SaltValueBytes As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(saltvalue)
        Dim CipherTextBytes As Byte() = Convert.FromBase64String(cipherText)
        Dim DerivePassword As New Security.Cryptography.Rfc2898DeriveBytes(passPhrase, SaltValueBytes, passwordIterations)
        Dim KeyBytes As Byte() = DerivePassword.GetBytes(keySize \ 8)
        Dim SymmetricKey As New Security.Cryptography.RijndaelManaged
        SymmetricKey.Mode = Security.Cryptography.CipherMode.CBC
        Dim Decryptor As Security.Cryptography.ICryptoTransform = SymmetricKey.CreateDecryptor(KeyBytes, InitialVectorBytes)
        Dim memoryStream As IO.MemoryStream = New IO.MemoryStream(CipherTextBytes)
        Dim CryptoStream As Security.Cryptography.CryptoStream = New Security.Cryptography.CryptoStream(memoryStream, Decryptor, Security.Cryptography.CryptoStreamMode.Read)
        ' PKCS7 padding makes the plaintext shorter than the ciphertext, so this buffer fits; only
        ' DecryptedByteCount bytes are decoded.
        Dim PlainTextBytes As Byte() = New Byte(CipherTextBytes.Length - 1) {}
        Dim DecryptedByteCount As Integer = CryptoStream.Read(PlainTextBytes, 0, PlainTextBytes.Length)
        memoryStream.Close()
        CryptoStream.Close()
        Dim PlainText As String = System.Text.Encoding.UTF8.GetString(PlainTextBytes, 0, DecryptedByteCount)
        Return PlainText
    End Function

    Public Function EncryptPassword(ByVal Password As String) As String

        Dim encrypted As String
        encrypted = Encrypt(Password, "PASSPHRASE_PLACEHOLDER", "SALT_PLACEHOLDER")

        ' Drops the last two Base64 characters. A 16-byte ciphertext (a password of up to 15 UTF-8
        ' bytes) is 24 characters ending in "==", so only padding goes. Decrypt needs the full
        ' string back.
        encrypted = Mid(encrypted, 1, encrypted.Length - 2)

        Return encrypted

    End Function
    Public Function Encrypt(ByVal plainText _
            As String, ByVal PassPhrase As String, ByVal SaltValue As String, Optional ByVal ToInteger As Boolean = False) As String

        Dim passwordIterations As Integer
        Dim initialVector As String
        Dim keySize As Integer

        'Preset Passing Password
        passwordIterations = 2
        initialVector = "@1B2c3D4e5F6g7H8"
        keySize = 256

        '' Convert strings defining encryption key characteristics into byte
        '' arrays. Let us assume that strings only contain ASCII codes.
        '' If strings include Unicode characters, use Unicode, UTF7, or UTF8
        '' encoding.
        Dim InitialVectorBytes As Byte()
        InitialVectorBytes = System.Text.Encoding.ASCII.GetBytes(initialVector)

        Dim SaltValueBytes As Byte()
        SaltValueBytes = System.Text.Encoding.ASCII.GetBytes(SaltValue)

        '' Convert our plaintext into a byte array.
        '' Let us assume that plaintext contains UTF8-encoded characters.
        Dim PlainTextBytes As Byte()
        PlainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText)

        '' First, we must create a password, from which the key will be
        '' derived. This password will be generated from the passphrase.
        '' The salt will be created from the salt value.
        Dim DerivePassword As Security.Cryptography.Rfc2898DeriveBytes
        DerivePassword = New Security.Cryptography.Rfc2898DeriveBytes(PassPhrase, SaltValueBytes, passwordIterations)

        '' Use the password to generate pseudo-random bytes for the encryption
        '' key. Specify the size of the key in bytes (instead of bits).
        Dim KeyBytes As Byte()
        ' 256 bits gives a 32-byte key; the 16-character ASCII vector supplies the 16 bytes that
        ' Rijndael's default 128-bit block needs.
        KeyBytes = DerivePassword.GetBytes(keySize \ 8)

        '' Create uninitialized Rijndael encryption object.

        Dim SymmetricKey As Security.Cryptography.RijndaelManaged
        SymmetricKey = New Security.Cryptography.RijndaelManaged()
        '' It is reasonable to set encryption mode to Cipher Block Chaining
        '' (CBC).

        SymmetricKey.Mode = Security.Cryptography.CipherMode.CBC
        ' Generate encryptor from the existing key bytes and initialization
        '' vector. Key size will be defined based on the number of the key
        '' bytes.
        Dim Encryptor As Security.Cryptography.ICryptoTransform
        Encryptor = SymmetricKey.CreateEncryptor(KeyBytes, InitialVectorBytes)

        '' Define memory stream which will be used to hold encrypted data.
        Dim MemoryStream As IO.MemoryStream
        MemoryStream = New IO.MemoryStream()

        '' Define cryptographic stream which will write into the memory stream.
        Dim CryptoStream As Security.Cryptography.CryptoStream
        CryptoStream = New Security.Cryptography.CryptoStream(MemoryStream, _
                                                              Encryptor, _
                                                              Security.Cryptography.CryptoStreamMode.Write)

        '' Start encrypting.
        CryptoStream.Write(PlainTextBytes, 0, PlainTextBytes.Length)

        '' Finish encrypting.
        CryptoStream.FlushFinalBlock()

        '' Convert our encrypted data from a memory stream into a byte array.
        Dim CipherTextBytes As Byte()
        ' Ciphertext is the plaintext rounded up to the next 16-byte block, always growing by at
        ' least one byte: 10 bytes give 16, and 16 give 32.
        CipherTextBytes = MemoryStream.ToArray()

        '' Close both streams.
        MemoryStream.Close()
        CryptoStream.Close()

        '' Convert encrypted data into a base64-encoded string.
        Dim CipherText As String
        CipherText = Convert.ToBase64String(CipherTextBytes)

        If ToInteger = True Then


        End If
        Return CipherText
    End Function
    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        ReadMES()
        RefreshDB()
    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click

    End Sub
End Class
