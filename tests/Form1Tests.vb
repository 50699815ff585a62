Imports System.IO
Imports Xunit

Public Class Form1Tests
    Private Const ZusiKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Zusi3"

    <Fact>
    Public Sub StartShowsTheDataFolderFromTheRegistry()
        ' Keeps the previous value so that the Finally block can put it back after the test
        ' overwrites it.
        Dim before As Object = Microsoft.Win32.Registry.GetValue(ZusiKey, "DatenVerzeichnis", Nothing)
        Microsoft.Win32.Registry.SetValue(ZusiKey, "DatenVerzeichnis", "/srv/zusi/daten")
        Try
            Using form As Global.ZusiChecker.Form1 = Harness.StartMainForm()
                Assert.Equal("/srv/zusi/daten", form.txtDaten.Text)
            End Using
        Finally
            Microsoft.Win32.Registry.SetValue(ZusiKey, "DatenVerzeichnis", If(before, ""))
        End Try
    End Sub

    <Fact>
    Public Sub StickCheckAnswersWithTheRealChecksumOrTheToolsError()
        ' The space in the name means the path must reach FileCheck as a single argument; if it
        ' were split, the stub would print its usage line instead of a checksum.
        Dim setup As String = Path.Combine(Harness.NewFolder(), "Setup mit Leerzeichen.exe")
        File.WriteAllText(setup, "not the setup")
        Using form As Global.ZusiChecker.Form1 = Harness.StartMainForm()
            form.txtStick.Text = setup
            ' The data check is clicked while the stick check runs.
            Dim click As New Windows.Forms.Timer With {.Interval = 1}
            ' This tick fires during the stick check's run, so the data button is clicked
            ' re-entrantly; Assert.Single below then requires that only one message box appears
            ' across the whole press.
            AddHandler click.Tick, Sub()
                                       click.Stop()
                                       form.btnDaten.PerformClick()
                                   End Sub
            click.Start()
            Dim dialog As String = Assert.Single(Harness.Press(form.btnStick))
            click.Dispose()
            Assert.StartsWith("Stick beschädigt: ", dialog)
            Assert.Contains("Ist: 73c899c120f11d87bcbead12a13c2410 Erwartet: fb170dee74ce8fd2dc9865317b1f1c68", dialog)
            Assert.Contains("Checksum: 73c899c120f11d87bcbead12a13c2410", form.txtOut.Text)

            form.txtOut.Text = ""
            form.txtStick.Text = ""
            ' With an empty path the tool fails, and the dialog must repeat exactly the non-blank
            ' text the form put into txtOut.
            dialog = Assert.Single(Harness.Press(form.btnStick))
            Assert.NotEqual("", form.txtOut.Text.Trim)
            Assert.Equal("Fehler beim ermitteln der Checksumme: " & form.txtOut.Text.Trim, dialog)

            ' Where the tool is there only as a dll, the check still answers.
            Environment.CurrentDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dll")
            form.txtStick.Text = setup
            ' The current directory now points at the dll folder, yet the same mismatch verdict is
            ' still expected.
            Assert.StartsWith("Stick beschädigt: ", Assert.Single(Harness.Press(form.btnStick)))
        End Using
    End Sub

    <Fact>
    Public Sub AddOnsCheckUsesTheNewestListAndCountsChangedAndMissingFiles()
        Dim data As String = Harness.NewFolder()
        Directory.CreateDirectory(Path.Combine(data, "Routes"))
        File.WriteAllText(Path.Combine(data, "a.txt"), "a")
        File.WriteAllText(Path.Combine(data, "Routes", "b.txt"), "b")
        File.WriteAllText(Path.Combine(data, "c.txt"), "c")
        Dim lists As String = Harness.NewFolder()
        File.WriteAllText(Path.Combine(lists, "pruef_20150914.md5"), "00000000000000000000000000000000 *a.txt")
        File.WriteAllText(Path.Combine(lists, "notiz_99999999.txt"), "no list")
        Using zip As New Ionic.Zip.ZipFile()
            zip.AddEntry("pruef_20160512.md5", "0cc175b9c0f1b6a831c399e269772661 *a.txt" & vbCrLf &
                         "92eb5ffee6ae2fec3ad71c777531578f *Routes\b.txt" & vbCrLf &
                         "4a8a08f09d37b73795649038408b5f33 *c.txt" & vbCrLf)
            zip.Save(Path.Combine(lists, "pruef_20160512.md5.zip"))
        End Using
        Dim url As String = Nothing
        ' Serve fills url by reference with the server root, which ends in a slash.
        Dim server As Process = Harness.Serve(lists, url)
        Try
            ' Set before the form is created, because the form proposes the list URL as soon as it
            ' starts.
            Global.ZusiChecker.My.MySettings.Default("Md5Url") = url
            Using form As Global.ZusiChecker.Form1 = Harness.StartMainForm()
                Assert.Equal(url & "pruef_20160512.md5.zip", form.txtDatenMd5.Text)
                form.txtDaten.Text = data
                ' All three files match the list, so the stub reports no deviations.
                Assert.Equal({"Datenbestand aktuell: Der Datenbestand ist aktuell und Unmodifiziert."}, Harness.Press(form.btnDaten))

                File.WriteAllText(Path.Combine(data, "a.txt"), "changed")
                File.Delete(Path.Combine(data, "Routes", "b.txt"))
                ' One file changed and one deleted give the stub one mismatching and one missing
                ' file.
                Assert.Equal({"Datenbestand aktuell: Der Datenbestand wurde geändert oder ist nicht aktuell: 1 Dateien wurden geändert, 1 nicht gefunden."}, Harness.Press(form.btnDaten))

                form.txtDatenMd5.Text = url & "pruef_20170101.md5"
                ' The list named here is not on the server, so the download fails; the error text
                ' repeats its prefix.
                Assert.StartsWith("Fehler beim Downloaden der Datei: Fehler beim Downloaden der Datei: ", Assert.Single(Harness.Press(form.btnDaten)))
            End Using
        Finally
            ' Killed in Finally so that the python3 server does not outlive a failing assertion.
            server.Kill()
        End Try
    End Sub
End Class
