' A working folder with Config.xml, the shipped database, the MES folders and the scanner stand-in
' linked as COM3, and Form1 shown in it as the program shows it.
Public Class Station
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder under the temp directory for each Station, so tests never share a config, a
    ''' database copy or MES files.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "TalviNor-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Mes As String = Path.Combine(Folder, "MES")
    Public ReadOnly Scanner As Process
    Public Form As Form1

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Mes, "Processed"))
        File.WriteAllText(Path.Combine(Folder, "Config.xml"),
            "<Config><Station><MES>" & Mes & "</MES><MachineName>WC01</MachineName><IPPLC>127.0.0.1</IPPLC><SCANNER>3</SCANNER></Station></Config>")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "myDB.s3db"), Path.Combine(Folder, "myDB.s3db"))
        ' The script gets the folder and the port number 3 and is expected to create COM3 inside
        ' the folder. Its standard input is redirected so a test can type codes into it.
        Scanner = Process.Start(New ProcessStartInfo("bash", "scanner.sh " & Folder & " 3") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        ' Without AutoFlush, a WriteLine could stay buffered, and the scanned code would never
        ' reach the form before WaitFor gives up.
        Scanner.StandardInput.AutoFlush = True
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(Folder, "COM3"))))
        ' Set before Form1 is built, so relative paths the form opens resolve inside Folder rather
        ' than the test binaries' directory.
        Directory.SetCurrentDirectory(Folder)
        Form = New Form1()
        Form.Show()
        ' A non-empty lbDefault shows that the form's first load has finished, so every test
        ' starts from the shipped row ITEM-000 / PO-000.
        Assert.True(WaitFor(Function() Text("lbDefault") <> ""))
    End Sub

    Public Function Text(control As String) As String
        ' Looks only at the form's top-level controls by Name. A name that is absent or nested
        ' inside a container gives Nothing and then a NullReferenceException.
        Return Form.Controls(control).Text
    End Function

    ' Pumps the form's messages until the condition holds or 15 seconds pass.
    Public Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim deadline = Now.AddSeconds(15)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' The condition is checked once more after the loop, so a state reached right at the
        ' deadline still counts. A timeout returns False, and the caller's Assert.True then fails.
        Return condition()
    End Function

    Public Function Drop(name As String, po As String, workCenter As String, item As String) As String
        Dim file = Path.Combine(Mes, name)
        ' The values are concatenated without XML escaping, so they must not contain '<' or '&'.
        IO.File.WriteAllText(file, "<ProductionOrder><Header><Sender>MES</Sender></Header><Order><OrderHeader><ProcessOrderNumber>" & po &
            "</ProcessOrderNumber><WorkCenter>" & workCenter & "</WorkCenter></OrderHeader><Material><ItemCode>" & item &
            "</ItemCode></Material></Order></ProductionOrder>")
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Scanner.Kill()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
    End Sub
End Class

Public Class StationTests
    <Fact>
    Public Sub StartShowsWorkCenterAndCurrentOrder()
        Using station As New Station()
            Assert.Equal("WC01", station.Text("lbWorkCenter"))
            Assert.Equal("ITEM-000", station.Text("lbDefault"))
            Assert.Equal("PO-000", station.Text("ProcessOrderValue"))

            ' A pass that fails on an empty table shows its error, and a later pass shows the new row.
            Using conn As New SQLite.SQLiteConnection("Data Source=" & Path.Combine(station.Folder, "myDB.s3db"))
                conn.Open()
                ' With the table empty, the form's next periodic pass fails and shows its error in
                ' lbStatus. Waiting for that error before the insert proves the failure is
                ' reported rather than skipped.
                Dim cmd As New SQLite.SQLiteCommand("delete from itemcode", conn)
                cmd.ExecuteNonQuery()
                Assert.True(Station.WaitFor(Function() station.Text("lbStatus") <> ""))
                ' The column order is item then order, so this row should show ITEM-7 in lbDefault
                ' and PO-7 in ProcessOrderValue.
                cmd.CommandText = "insert into itemcode values ('ITEM-7', 'PO-7')"
                cmd.ExecuteNonQuery()
            End Using
            Assert.True(Station.WaitFor(Function() station.Text("ProcessOrderValue") = "PO-7"))
            Assert.Equal("ITEM-7", station.Text("lbDefault"))
        End Using
    End Sub

    <Fact>
    Public Sub MesImportUpdatesOwnOrdersMovesOthersAndKeepsMalformedFiles()
        Using station As New Station()
            Dim own = station.Drop("order.xml", "PO-4711", "WC01", "ITEM-42")
            Assert.True(Station.WaitFor(Function() station.Text("lbStatus").EndsWith("OK " & own) AndAlso station.Text("lbDefault") = "ITEM-42"))
            Assert.Equal("PO-4711", station.Text("ProcessOrderValue"))
            Assert.False(File.Exists(own))
            ' The processed copy is renamed with a prefix of eight digits, an underscore and six
            ' digits, for example 20240101_120000_order.xml.
            Assert.Matches("^\d{8}_\d{6}_order\.xml$", Path.GetFileName(Directory.GetFiles(Path.Combine(station.Mes, "Processed")).Single()))

            ' Work centre WC02 differs from MachineName WC01, yet the file is still reported OK
            ' and moved, giving two processed files.
            Dim other = station.Drop("other.xml", "PO-9", "WC02", "ITEM-9")
            Assert.True(Station.WaitFor(Function() station.Text("lbStatus").EndsWith("OK " & other)))
            Assert.Equal(2, Directory.GetFiles(Path.Combine(station.Mes, "Processed")).Length)

            Dim bad = Path.Combine(station.Mes, "bad.xml")
            File.WriteAllText(bad, "<ProductionOrder><Header/></ProductionOrder>")
            ' A file with only a header fails with this message. It stays in MES, and the current
            ' item and order are unchanged.
            Assert.True(Station.WaitFor(Function() station.Text("lbStatus").EndsWith("Cannot find table 2.")))
            Assert.True(File.Exists(bad))
            Assert.Equal("ITEM-42", station.Text("lbDefault"))
            Assert.Equal("PO-4711", station.Text("ProcessOrderValue"))
        End Using
    End Sub

    <Fact>
    Public Sub RefreshButtonImportsANewFileAtOnce()
        Using station As New Station()
            station.Drop("order.xml", "PO-5", "WC01", "ITEM-5")
            ' PerformClick runs the handler synchronously, so the import is checked immediately,
            ' without WaitFor.
            CType(station.Form.Controls("Button1"), Button).PerformClick()
            Assert.Equal("ITEM-5", station.Text("lbDefault"))
            Assert.Equal("PO-5", station.Text("ProcessOrderValue"))
        End Using
    End Sub

    <Fact>
    Public Sub ScannedCodeIsSkyBlueWhenItIsTheCurrentItemAndPinkOtherwise()
        Using station As New Station()
            Dim scanned = station.Form.Controls("lbScanned")
            ' A line written to the script's input reaches the form as a scanned code. ITEM-000
            ' matches lbDefault and so turns SkyBlue.
            station.Scanner.StandardInput.WriteLine("ITEM-000")
            Assert.True(Station.WaitFor(Function() scanned.Text = "ITEM-000"))
            Assert.Equal(Color.SkyBlue, scanned.BackColor)
            station.Scanner.StandardInput.WriteLine("ITEM-999")
            Assert.True(Station.WaitFor(Function() scanned.Text = "ITEM-999"))
            Assert.Equal(Color.Pink, scanned.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub TitleShowsWhetherThePlcAnswers()
        Dim plc = Process.Start(New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plc.exe")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            ' Blocks until Plc.exe prints its listening line, so the Station below connects only
            ' after port 102 is open.
            plc.StandardOutput.ReadLine()
            Using station As New Station()
                Assert.Equal("TalviNor    PLC Status:  Connected 127.0.0.1", station.Form.Text)
            End Using
        Finally
            plc.Kill()
            ' Waiting for the exit closes the listener before the second Station, so that Station
            ' finds no peer and shows DisConnected.
            plc.WaitForExit()
        End Try
        Using station As New Station()
            Assert.Equal("TalviNor    PLC Status:  DisConnected 127.0.0.1", station.Form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DecryptReversesEncryptAndEncryptPasswordDropsTheLastTwoCharacters()
        Dim form As New Form1()
        Dim cipher = form.Encrypt("secret", "phrase", "saltvalue")
        Assert.Equal("secret", form.Decrypt(cipher, "phrase", "saltvalue"))
        Dim full = form.Encrypt("pw", "PASSPHRASE_PLACEHOLDER", "SALT_PLACEHOLDER")
        ' EncryptPassword must match Encrypt with this passphrase and salt, with the last two
        ' characters removed.
        Assert.Equal(full.Remove(full.Length - 2), form.EncryptPassword("pw"))
    End Sub
End Class
