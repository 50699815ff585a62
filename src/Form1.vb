' Sets up a form that checks two things with an external FileCheck tool: a setup file found on a
' removable drive, and an installed data folder compared against a checksum list. The constructor
' pre-fills the text boxes from the drives, the registry and an HTML listing at
' My.Settings.Md5Url. Each button starts FileCheck with redirected output, and two reader threads
' fill shared buffers while the UI thread polls them. The UI thread then reads the tool's output
' lines to pick the message box it shows.
Imports System.IO

Public Class Form1
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            ' The last ready drive that has the setup file wins, because each match overwrites
            ' txtStick.
            For Each di As DriveInfo In DriveInfo.GetDrives
                ' A drive whose root can't be listed is skipped, and the search goes on.
                Try
                    If di.IsReady Then
                        ' The folder check runs first, so drives without the folder skip the file
                        ' lookup.
                        If di.RootDirectory.GetDirectories("Vollversion").Length > 0 Then
                            If di.RootDirectory.GetFiles("Vollversion\Setup_Zusi3_Hobby_2015-09-14.exe").Length > 0 Then
                                txtStick.Text = di.RootDirectory.GetFiles("Vollversion\Setup_Zusi3_Hobby_2015-09-14.exe")(0).FullName
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'nichts
                End Try
            Next
        Catch ex As Exception
            'nichts
        End Try
        Try
            ' If the key or value is missing, the text box is left empty or blank, and the user
            ' can type the folder in.
            txtDaten.Text = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Zusi3", "DatenVerzeichnis", ""))
        Catch ex As Exception
            'nichts
        End Try
        Try
            Dim wc As New Net.WebClient
            Dim res As String = wc.DownloadString(My.Settings.Md5Url)
            ' Piece 0 is the page text before the first href, so the loop starts at 1. Each later
            ' piece is cut at its closing quote to get the link target.
            Dim entries As String() = res.Split(New String() {"href="""}, StringSplitOptions.None)
            Dim files As New List(Of String)
            For i As Integer = 1 To entries.Length - 1
                files.Add(entries(i).Split(""""c)(0))
            Next
            Dim md5Files As New List(Of String)
            Dim md5Numbers As New List(Of Integer)
            For Each f As String In files
                ' The ".md5" test matches anywhere in the link, not only at the end.
                If Not f.Contains(".md5") Then
                    Continue For
                End If
                Dim digits As New List(Of Char)
                Dim runEnded As Boolean = False
                ' Only the part before the first dot is scanned, and only its last run of digits
                ' is kept. For "daten_2019_07.md5" the run "2019" is cleared when "0" follows the
                ' "_", which leaves 7.
                Dim baseName As String = f.Split("."c)(0)

                For Each c As Char In baseName
                    If Char.IsNumber(c) Then
                        If runEnded Then
                            digits.Clear()
                        End If
                        runEnded = False
                        digits.Add(c)
                    Else
                        runEnded = True
                    End If

                Next
                ' A name with no digits, or with too many for an Integer, makes Parse throw, and
                ' txtDatenMd5 then stays empty.
                md5Numbers.Add(Integer.Parse(digits.ToArray))
                md5Files.Add(f)
            Next
            Dim sortedNumbers As New List(Of Integer)(md5Numbers)
            sortedNumbers.Sort()
            ' The highest number wins. If two files share it, IndexOf returns the first one
            ' listed.
            Dim md5Name As String = md5Files(md5Numbers.IndexOf(sortedNumbers(sortedNumbers.Count - 1)))
            ' The link is appended directly to the listing URL, so it has to be relative to that
            ' address.
            txtDatenMd5.Text = My.Settings.Md5Url & md5Name
        Catch ex As Exception
            'nichts
        End Try
        Me.btnDaten.Select()
    End Sub
    ''' <summary>
    ''' The UI thread reads errs and outs only after both reader threads have ended, so they need no
    ''' lock.
    ''' </summary>
    Dim errs As Text.StringBuilder
    Dim outs As List(Of String)
    Dim textBuffer As Text.StringBuilder
    ' Guards textBuffer, which both reader threads append to while the UI thread empties it.
    Dim textLock As New Object
    ''' <summary>
    ''' Checks the setup file found on the stick and compares FileCheck's "Checksum: " line with a
    ''' fixed expected value.
    ''' </summary>
    Private Sub btnStick_Click(sender As Object, e As EventArgs) Handles btnStick.Click
        Dim pname As String = "FileCheck.exe"
        ' Both names are relative, so they resolve against the current working directory, and the
        ' exe is preferred.
        If Not File.Exists("FileCheck.exe") Then
            If File.Exists("FileCheck.dll") Then
                pname = "FileCheck.dll"
            End If
        End If
        ' Quotes in the path are removed and the whole path is wrapped in one pair, so a path with
        ' spaces reaches the tool as a single argument.
        Dim si As New ProcessStartInfo(pname, String.Format("""{0}""", txtStick.Text.Replace("""", "")))
        If pname = "FileCheck.dll" Then
            ' A dll can't be started by itself; the dotnet host runs it.
            si.FileName = "dotnet"
            si.Arguments = pname & " " & si.Arguments
        End If
        si.UseShellExecute = False
        si.RedirectStandardError = True
        si.RedirectStandardOutput = True
        si.CreateNoWindow = True
        Dim p As Process = Process.Start(si)
        ' Both buttons are disabled because DoEvents below can process a click on either, which
        ' would replace errs, outs, textBuffer and prc while the readers still use them.
        btnStick.Enabled = False
        btnDaten.Enabled = False
        errs = New Text.StringBuilder()
        outs = New List(Of String)
        textBuffer = New Text.StringBuilder()
        ' prc has to be set before the threads start, because both readers take the process from
        ' it.
        prc = p
        Dim errorReader As New Threading.Thread(AddressOf ReadStandardError)
        errorReader.Start()
        Dim outputReader As New Threading.Thread(AddressOf ReadStandardOutput)
        outputReader.Start()
        ' Polling with Sleep and DoEvents keeps the form responsive. The separate readers drain
        ' both pipes, so the child process can't stall on a full pipe.
        While True
            SyncLock textLock
                If textBuffer.Length > 0 Then
                    txtOut.Text = txtOut.Text & textBuffer.ToString
                End If
                ' The buffer is swapped inside the lock, so a line appended after the copy is
                ' shown on the next pass.
                textBuffer = New Text.StringBuilder
            End SyncLock
            ' Text the readers add after the last poll stays in the buffer and is not shown.
            If (p.HasExited AndAlso Not errorReader.IsAlive AndAlso Not outputReader.IsAlive) Then
                Exit While
            End If
            Threading.Thread.Sleep(200)
            Application.DoEvents()
        End While
        btnStick.Enabled = True
        btnDaten.Enabled = True
        p.Dispose()
        ' Any text on standard error counts as failure, whatever the exit code was.
        If errs.Length > 0 Then
            MessageBox.Show(errs.ToString, "Fehler beim ermitteln der Checksumme", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        For Each line As String In outs
            ' Only the first line with this prefix decides the result.
            If line.StartsWith("Checksum: ") Then
                Dim result As String = line.Substring("Checksum: ".Length).Trim
                If result.ToLower = "fb170dee74ce8fd2dc9865317b1f1c68" Then
                    MessageBox.Show("Stick scheint unbeschädikt, Prüfsumme entspricht dem erwarteten Wert fb170dee74ce8fd2dc9865317b1f1c68.", "Stick intakt", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                Else
                    MessageBox.Show("Stick scheint beschädigt. Die Prüfsumme von Zusi stimmt nicht mit der erwarteten Prüfusmme überein. Ist: " & result & " Erwartet: fb170dee74ce8fd2dc9865317b1f1c68", "Stick beschädigt", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            End If
        Next
        MessageBox.Show("Die Programmausgabe hatte nicht das erwartete Format", "Fehler beim ermitteln der Checksumme", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    Dim prc As Process = Nothing
    Private Sub ReadStandardError()
        ' EndOfStream blocks until data arrives or the pipe closes, so the thread ends when the
        ' process closes its stream.
        While (Not prc.StandardError.EndOfStream)
            Dim line As String = prc.StandardError.ReadLine
            ' Lines are joined with no separator, so multi-line errors run together in the message
            ' box.
            errs.Append(line)
            SyncLock textLock
                textBuffer.Append(line)
                textBuffer.Append(Environment.NewLine)
            End SyncLock
        End While
    End Sub
    Private Sub ReadStandardOutput()
        While (Not prc.StandardOutput.EndOfStream)
            Dim line As String = prc.StandardOutput.ReadLine
            outs.Add(line)
            SyncLock textLock
                textBuffer.Append(line)
                textBuffer.Append(Environment.NewLine)
            End SyncLock
        End While
    End Sub
    Private Sub btnDaten_Click(sender As Object, e As EventArgs) Handles btnDaten.Click
        Dim chksumfile As String = txtDatenMd5.Text
        Dim downloadUri As Uri = Nothing
        ' A Windows absolute path also parses as a file URI, so a local list gets copied to a temp
        ' file this way too.
        If Uri.TryCreate(txtDatenMd5.Text, UriKind.Absolute, downloadUri) Then
            'Need to download chksumfile
            chksumfile = Path.GetTempFileName

            Try
                Dim wc As New Net.WebClient
                wc.DownloadFile(downloadUri, chksumfile)
                Dim downloaded As String = chksumfile
                ' Anything that isn't a single-entry archive throws here. chksumfile then still
                ' names the downloaded file, and that file is kept.
                Try
                    chksumfile = TryUnzip(chksumfile)
                    File.Delete(downloaded)
                Catch ex As Exception
                    'Nothing
                End Try
            Catch ex As Exception
                MessageBox.Show("Fehler beim Downloaden der Datei: " + ex.ToString, "Fehler beim Downloaden der Datei", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' If GetTempFileName itself failed, chksumfile still holds the text box value when
                ' this runs.
                File.Delete(chksumfile)
                Return
            End Try
        End If

        Dim pname As String = "FileCheck.exe"
        If Not File.Exists("FileCheck.exe") Then
            If File.Exists("FileCheck.dll") Then
                pname = "FileCheck.dll"
            End If
        End If

        Dim dirname = txtDaten.Text.Replace("""", "")
        ' A trailing backslash would escape the closing quote in the command line. Doubling it, as
        ' in "C:\Daten\\", keeps it a literal backslash.
        If dirname.EndsWith("\") Then
            dirname = dirname & "\"
        End If

        ' The tool gets the -v flag, then the data folder, then the checksum list file.
        Dim si As New ProcessStartInfo(pname, String.Format("-v ""{0}"" ""{1}""", dirname, chksumfile.Replace("""", "")))
        If pname = "FileCheck.dll" Then
            ' A dll can't be started by itself; the dotnet host runs it.
            si.FileName = "dotnet"
            si.Arguments = pname & " " & si.Arguments
        End If
        si.UseShellExecute = False
        si.RedirectStandardError = True
        si.RedirectStandardOutput = True
        si.CreateNoWindow = True
        Dim p As Process = Process.Start(si)
        btnDaten.Enabled = False
        btnStick.Enabled = False
        errs = New Text.StringBuilder()
        outs = New List(Of String)
        textBuffer = New Text.StringBuilder()
        prc = p
        Dim errorReader As New Threading.Thread(AddressOf ReadStandardError)
        errorReader.Start()
        Dim outputReader As New Threading.Thread(AddressOf ReadStandardOutput)
        outputReader.Start()
        While True
            SyncLock textLock
                If textBuffer.Length > 0 Then
                    txtOut.Text = txtOut.Text & textBuffer.ToString
                End If
                textBuffer = New Text.StringBuilder
            End SyncLock
            If (p.HasExited AndAlso Not errorReader.IsAlive AndAlso Not outputReader.IsAlive) Then
                Exit While
            End If
            Threading.Thread.Sleep(200)
            Application.DoEvents()
        End While
        btnDaten.Enabled = True
        btnStick.Enabled = True
        p.Dispose()
        ' The list was a temp file of its own when it was downloaded.
        If downloadUri IsNot Nothing Then
            File.Delete(chksumfile)
        End If
        If errs.Length > 0 Then
            MessageBox.Show(errs.ToString, "Fehler beim ermitteln der Checksumme", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        For Each line As String In outs
            ' Only the first matching summary line is used. Other output lines are ignored.
            If line.StartsWith("No deviations found!") Then
                MessageBox.Show("Der Datenbestand ist aktuell und Unmodifiziert.", "Datenbestand aktuell", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            ElseIf line.Contains(" files have mismatching checksums, ") Then
                ' "3 files have mismatching checksums, 5 files were not found!" splits into "3"
                ' and "5". RemoveEmptyEntries drops the empty piece after the second marker.
                Dim parts As String() = line.Split(New String() {" files have mismatching checksums, ", " files were not found!"}, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length <> 2 Then
                    MessageBox.Show("Die Programmausgabe hatte nicht das erwartete Format", "Fehler beim ermitteln der Checksumme", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                Dim changed As String = parts(0)
                Dim notfound As String = parts(1)
                MessageBox.Show(String.Format("Der Datenbestand wurde geändert oder ist nicht aktuell: {0} Dateien wurden geändert, {1} nicht gefunden.", changed, notfound), "Datenbestand aktuell", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Next
        MessageBox.Show("Die Programmausgabe hatte nicht das erwartete Format", "Fehler beim ermitteln der Checksumme", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Expects an archive with exactly one entry. It writes that entry to a new temp file and
    ''' returns its path, and it throws IOException for zero or several entries.
    ''' </summary>
    Private Function TryUnzip(filename As String) As String
        Using zip As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(filename)
            If zip.Count > 1 Then
                Throw New IOException("Kann ZIP-Datei nicht zurdnen: Zu viele Einträge")
            End If
            If zip.Count < 1 Then
                Throw New IOException("Kann ZIP-Datei nicht zurdnen: Kann keine Dateien erkannt")
            End If
            Dim itr As IEnumerator(Of Ionic.Zip.ZipEntry) = zip.Entries.GetEnumerator
            itr.MoveNext()
            Dim entry As Ionic.Zip.ZipEntry = itr.Current
            Dim newfilename As String = Path.GetTempFileName()
            ' OpenWrite opens the empty file that GetTempFileName created, and Extract writes the
            ' entry's bytes into it.
            Dim outstream As FileStream = File.OpenWrite(newfilename)
            entry.Extract(outstream)
            outstream.Close()
            Return newfilename
        End Using
    End Function

End Class
