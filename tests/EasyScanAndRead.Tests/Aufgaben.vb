' Ein Test je Aufgabe des Programms, durch Form1 so, wie das Programm es zusammenfügt.
Public Class Aufgaben
    <Fact>
    Public Sub Start_legt_Ini_an_und_wählt_die_Einstellung_vor()
        MitForm1(
            Sub(F)
                ' MitForm1 deletes the ini before Form1 starts, so "11" and the preselected entry
                ' 1 are what Form1 writes and selects on a fresh start without any settings.
                Assert.Equal("11", File.ReadAllText(Path.Combine(Programmordner, "Easyscanandread.ini")))
                Assert.True(Directory.Exists(Path.Combine(Programmordner, "Gespeicherte Texte")))
                Assert.Equal(1, F.LstEinstell.SelectedIndex)
                Assert.StartsWith("Willkommen bei EasyScan", F.LblHallo.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ScannenUndLesen_zeigt_den_Text_der_Seite()
        ' ShowAcquireImage takes its page from SCANNER_IMAGE, so a freshly drawn page makes the
        ' scan succeed; the Finally clears the variable again, because Scanner_ohne_Seite relies
        ' on it being unset.
        Environment.SetEnvironmentVariable("SCANNER_IMAGE", Seite(NeuerOrdner("Scanner"), "seite.png"))
        Try
            MitForm1(
                Sub(F)
                    F.CmdStart.PerformClick()
                    ' Reading runs in the background; stopping on either the shown text or any
                    ' dialog lets a failure show up in Assert.Empty with its message instead of as
                    ' a 120-second timeout.
                    Warten(Function() F.Rtf.Visible OrElse Meldungen.Count > 0)
                    Assert.Empty(Meldungen)
                    ' Only a phrase of Brieftext is checked, because recognised text need not
                    ' match the drawn text character for character.
                    Assert.Contains("Antrag bei uns", F.Rtf.Text)
                    Assert.True(F.CmdSpeichern.Enabled)
                End Sub)
        Finally
            Environment.SetEnvironmentVariable("SCANNER_IMAGE", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub GrafikLesen_liest_die_gewählte_Datei()
        Dim Ordner As String = NeuerOrdner("Bilder")
        Seite(Ordner, "Brief.png")
        MitForm1(
            Sub(F)
                ' Pfad is set through reflection before the click, so the list is expected to show
                ' this folder, whose only file Brief.png becomes entry 0.
                Setze(F, "Pfad", Ordner)
                F.CmdGrafik.PerformClick()
                Assert.Equal(0, F.LstBox.SelectedIndex)
                ' Taste calls the private KeyPress handler directly with no sender; character 13
                ' is Enter, which starts reading the selected file.
                Taste(F, "LstBox_KeyPress", ChrW(13))
                ' Ein zweites Enter, während die Seite noch gelesen wird, bleibt ohne Folgen.
                Taste(F, "LstBox_KeyPress", ChrW(13))
                ' One dialog message is tolerated while waiting; only a second one ends the wait
                ' before the text appears.
                Warten(Function() F.Rtf.Visible OrElse Meldungen.Count > 1)
                Assert.Contains("Antrag bei uns", F.Rtf.Text)
                ' Escape from the shown text is expected to return to the file list, not to the
                ' start screen.
                Escape(F)
                Assert.True(F.LstBox.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub Speichern_schreibt_den_Text_nach_Gespeicherte_Texte()
        MitForm1(
            Sub(F)
                ' Lesen puts the text into scan.txt and calls Form1.Lesen directly, so no scan or
                ' recognition is involved.
                Lesen(F, Brieftext & vbLf)
                ' The string goes into the TextBox of the next modal dialog, which is then
                ' confirmed with OK; the saved file is named only "brief1", without the typed
                ' folder.
                Antworten.Enqueue("d:\briefe\brief1")
                F.CmdSpeichern.PerformClick()
                ' The file is expected with CRLF line ends, although the text was read with LF.
                Assert.Equal((Brieftext & vbLf).Replace(vbLf, vbCrLf),
                             File.ReadAllText(Path.Combine(Programmordner, "Gespeicherte Texte", "brief1.txt")))
            End Sub)
    End Sub

    <Fact>
    Public Sub Einstellungen_OK_schreibt_die_Ini_und_gilt_sofort()
        MitForm1(
            Sub(F)
                F.CmdEinstellungen.PerformClick()
                F.LstEinstell.SelectedIndex = 2
                F.CmdOk.PerformClick()
                ' Entry 2 is written as "02", and Drehaktion already holds 2 without a restart.
                Assert.Equal("02", File.ReadAllText(Path.Combine(Programmordner, "Easyscanandread.ini")))
                Assert.Equal(2, Lies(F, "Drehaktion"))
                Assert.False(F.LstEinstell.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub Escape_geht_vom_Text_zurück_und_beendet_auf_dem_Startbild()
        MitForm1(
            Sub(F)
                Lesen(F, Brieftext & vbLf)
                Escape(F)
                Assert.False(F.Rtf.Visible)
                Assert.True(F.CmdStart.Enabled AndAlso F.CmdSpeichern.Enabled)
                ' The first Escape only leaves the text, so FormClosing has not run and Beendet is
                ' still None.
                Assert.Equal(CloseReason.None, Beendet)
                Escape(F)
                ' On the start screen Escape ends the program through Application.Exit; the
                ' handler in MitForm1 records ApplicationExitCall and cancels the close.
                Assert.Equal(CloseReason.ApplicationExitCall, Beendet)
            End Sub)
    End Sub
End Class
