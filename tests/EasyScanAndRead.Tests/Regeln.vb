' Die Regeln, Zweige und Fehlerwege, auf denen die Aufgaben ruhen.
Public Class Regeln
    <Fact>
    Public Sub Lesen_bereinigt_den_Text_und_erkennt_Leerseiten()
        MitForm1(
            Sub(F)
                ' Cleanup cases: a double space, an empty line, "lch" for "ich", and a stray "~#~"
                ' token, while umlauts, ß and capitals must survive.
                Lesen(F, "Sehr  geehrte Frau Müller," & vbLf & vbLf & "lch kann ~#~ das Straße ÄRGER." & vbLf)
                Assert.Equal("Sehr geehrte Frau Müller," & vbLf & "ich kann das Straße ÄRGER." & vbLf, F.Rtf.Text)
                Escape(F)
                ' Wie nach einem Scan sind die Knöpfe aus; nach der Leerseite sind sie wieder da.
                F.AlleCmdsAusschalten()
                ' "~ a" holds no usable word, so the page counts as blank: Rtf stays hidden,
                ' exactly one "Leerseite" message appears and the buttons come back.
                Lesen(F, "~ a" & vbLf)
                Assert.False(F.Rtf.Visible)
                Assert.Contains("Leerseite", Meldungen.Single())
                Assert.True(F.CmdStart.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub Lesen_dreht_bei_schwacher_Erkennung_je_nach_Einstellung()
        MitForm1(
            Sub(F)
                ' An empty 40×20 scan.png gives a rotation pass a page to turn; its sides later
                ' show whether it was turned.
                Dim Seite As String = Path.Combine(Programmordner, "scan.png")
                Using Bild As New Bitmap(40, 20)
                    Bild.Save(Seite, Imaging.ImageFormat.Png)
                End Using
                ' Ein Durchgang mit Wörtern ohne Kennwörter: "Text", wenn der Text gezeigt wird,
                ' sonst der Hinweis des neuen Durchgangs, der auf dem leeren Bild als Leerseite endet.
                Dim Durchgang = Function(Drehaktion As Integer, Durchlauf As Integer, Wörter As Integer) As String
                                    Setze(F, "Drehaktion", Drehaktion)
                                    Setze(F, "Durchlauf", Durchlauf)
                                    ' Erw points the next pass at scan.png.
                                    Setze(F, "Erw", ".png")
                                    ' Each pass resets Rtf and Meldungen, so only the outcome of
                                    ' this pass is seen.
                                    F.Rtf.Visible = False
                                    Meldungen.Clear()
                                    Lesen(F, String.Join(" ", Enumerable.Repeat("xyq", Wörter)) & vbLf)
                                    If F.Rtf.Visible Then Return "Text"
                                    ' A new pass on the empty page ends in a blank-page dialog;
                                    ' LblMoment still shows that pass's hint.
                                    Warten(Function() Meldungen.Count > 0)
                                    Return F.LblMoment.Text
                                End Function
                ' Mit dem Zeilenumbruch am Ende ergeben 29 Wörter 30 Tokens, 30 Wörter 31.
                Assert.Equal("Text", Durchgang(1, 0, 29))
                ' Drehaktion 0 never turns, even at 31 tokens.
                Assert.Equal("Text", Durchgang(0, 0, 30))
                ' With Drehaktion 1, 30 tokens are shown, but 31 tokens before any turn (Durchlauf
                ' 0) start a new pass.
                Assert.Equal("Blatt wird gedreht und neu gelesen ...", Durchgang(1, 0, 30))
                ' With Drehaktion 1, one pass already done (Durchlauf 1) means the text is shown.
                Assert.Equal("Text", Durchgang(1, 1, 30))
                Assert.Equal("Blatt wird gedreht und neu gelesen ...", Durchgang(2, 0, 30))
                Using Bild As New Bitmap(Seite)
                    ' The 40×20 page now stands 20×40, so its sides were swapped.
                    Assert.Equal(New Size(20, 40), Bild.Size)
                End Using
                ' Drehaktion 2 allows a second turn after the first pass.
                Assert.Equal("Blatt wird wieder gedreht und neu gelesen ...", Durchgang(2, 1, 30))
                ' Drehaktion 3 with Durchlauf 3 shows the text.
                Assert.Equal("Text", Durchgang(3, 3, 30))
            End Sub)
    End Sub

    <Fact>
    Public Sub Lesen_dreht_eine_kopfstehende_PNG_Seite_und_Einstellung_3_erkennt_die_Lage()
        Dim Ordner As String = NeuerOrdner("Kopf")
        Seite(Ordner, "kopf.png", RotateFlipType.Rotate180FlipNone)
        ' Each ini value gets its own MitForm1, which writes the ini before Form1 starts; in other
        ' tests its second digit matched Drehaktion.
        For Each Ini In {"01", "03"}
            MitForm1(
                Sub(F)
                    Setze(F, "Pfad", Ordner)
                    ' The folder holds only kopf.png, so the preselected first entry is the one
                    ' Enter reads.
                    Rufe(F, "ZeigDateiListe", Ordner)
                    Taste(F, "LstBox_KeyPress", ChrW(13))
                    Warten(Function() F.Rtf.Visible OrElse Meldungen.Count > 0)
                    Assert.Contains("Antrag bei uns", F.Rtf.Text)
                End Sub, Ini)
        Next
    End Sub

    <Fact>
    Public Sub Ini_mit_unbekannter_Drehaktion_wird_neu_geschrieben()
        MitForm1(
            Sub(F)
                ' Drehaktion 5 from "15" is unknown, so the ini is expected to be replaced with
                ' the defaults "11".
                Assert.Equal("11", File.ReadAllText(Path.Combine(Programmordner, "Easyscanandread.ini")))
                Assert.Equal(1, F.LstEinstell.SelectedIndex)
            End Sub, "15")
    End Sub

    <Fact>
    Public Sub GrafikLesen_Liste_filtert_zeigt_Größen_und_fängt_Systemdateien_ab()
        Dim Ordner As String = NeuerOrdner("Liste")
        ' Each entry is name:size; empty files of that many bytes suffice, since only name and
        ' size are listed; .txt and an extensionless file must be left out, uppercase .JPG kept.
        For Each Datei In {"a.bmp:999", "B.JPG:45678", "c.tif:1234567", "notiz.txt:10", "ohne:10"}
            Dim Teile = Datei.Split(":"c)
            File.WriteAllBytes(Path.Combine(Ordner, Teile(0)), New Byte(CInt(Teile(1)) - 1) {})
        Next
        MitForm1(
            Sub(F)
                Rufe(F, "ZeigDateiListe", Ordner)
                ' Everything after the last double space is cut off, and the entries are sorted
                ' ordinally (uppercase B before a), so neither that tail nor the list order
                ' matters; 45678 bytes show as 45KB, 1234567 as 1MB, 999 as 999B.
                Assert.Equal({"B.JPG  **  45KB  ", "a.bmp  **  999B  ", "c.tif  **  1MB  "},
                             F.LstBox.Items.Cast(Of String)().Select(Function(Eintrag) Eintrag.Remove(Eintrag.LastIndexOf("  ") + 2)).OrderBy(Function(Eintrag) Eintrag, StringComparer.Ordinal))
                Assert.Equal(0, F.LstBox.SelectedIndex)

                ' Ein Ordner ohne Bilder: Meldung, dann wieder der Ordnerdialog (hier abgebrochen).
                Antworten.Enqueue(DialogResult.OK)
                ' The first answer confirms the "no images" message, the second cancels the folder
                ' dialog that follows, so exactly two dialogs are recorded.
                Antworten.Enqueue(DialogResult.Cancel)
                Rufe(F, "ZeigDateiListe", NeuerOrdner("Leer"))
                Assert.Contains("Keine Grafikdateien vorhanden!", Meldungen(0))
                Assert.Equal(2, Meldungen.Count)

                ' Die Arbeitskopie scan.png des Programms wird nicht gelesen.
                Using Bild As New Bitmap(40, 20)
                    ' scan.png in the program folder is Form1's working copy.
                    Bild.Save(Path.Combine(Programmordner, "scan.png"), Imaging.ImageFormat.Png)
                End Using
                Setze(F, "Pfad", Programmordner)
                Rufe(F, "ZeigDateiListe", Programmordner)
                ' Single matches by prefix because each entry carries the size after the name.
                F.LstBox.SelectedItem = F.LstBox.Items.Cast(Of String)().Single(Function(Eintrag) Eintrag.StartsWith("scan.png"))
                Taste(F, "LstBox_KeyPress", ChrW(13))
                Assert.Contains("Systemdatei", Meldungen.Last())
                ' After the "Systemdatei" message no background read may have started.
                Assert.False(F.BackgroundWorker1.IsBusy)
            End Sub)
    End Sub

    <Fact>
    Public Sub Scanner_ohne_Seite_meldet_den_Fehler_und_kein_Bild()
        MitForm1(
            Sub(F)
                ' Without SCANNER_IMAGE, ShowAcquireImage throws an InvalidOperationException
                ' naming the variable; its text must reach the first message, followed by the "no
                ' image" message.
                F.CmdStart.PerformClick()
                Assert.Contains("Ein Fehler ist aufgetreten!", Meldungen(0))
                Assert.Contains("SCANNER_IMAGE", Meldungen(0))
                Assert.Contains("Es wurde kein Bild erfasst!", Meldungen(1))
                Assert.False(F.BackgroundWorker1.IsBusy)
            End Sub)
    End Sub

    <Fact>
    Public Sub Speichern_hängt_an_überschreibt_und_kehrt_zum_Text_zurück()
        MitForm1(
            Sub(F)
                Dim Datei As String = Path.Combine(Programmordner, "Gespeicherte Texte", "brief.txt")
                Lesen(F, "Die erste Seite" & vbLf)
                ' The saved file uses CRLF, so the shown text is converted for comparison.
                Dim Erste As String = F.Rtf.Text.Replace(vbLf, vbCrLf)
                Antworten.Enqueue("brief")
                F.CmdSpeichern.PerformClick()

                ' Angeboten wird der letzte Name; die Datei gibt es schon: die Auswahl erscheint.
                Lesen(F, "Die zweite Seite" & vbLf)
                Dim Zweite As String = F.Rtf.Text.Replace(vbLf, vbCrLf)
                ' Both Escape and entry 2 with Enter must return to the text without writing or
                ' ending the program.
                For Each Zurück As Action In {Sub() Escape(F), Sub()
                                                                    F.LstWahl.SelectedIndex = 2
                                                                    Taste(F, "LstWahl_KeyPress", ChrW(13))
                                                                End Sub}
                    F.CmdSpeichern.PerformClick()
                    Assert.True(F.LstWahl.Visible)
                    Zurück()
                    Assert.False(F.LstWahl.Visible)
                    Assert.True(F.Rtf.Visible)
                Next
                Assert.Equal(CloseReason.None, Beendet)
                Assert.Equal(Erste, File.ReadAllText(Datei))

                F.CmdSpeichern.PerformClick()
                F.LstWahl.SelectedIndex = 0
                ' Entry 0 confirmed with the space key appends the new page after a "::: nächste
                ' Seite :::" line.
                Taste(F, "LstWahl_KeyPress", " "c)
                Assert.Equal(Erste & vbCrLf & "::: nächste Seite :::" & vbCrLf & Zweite, File.ReadAllText(Datei))

                Lesen(F, "Die dritte Seite" & vbLf)
                F.CmdSpeichern.PerformClick()
                F.LstWahl.SelectedIndex = 1
                ' Entry 1 overwrites the file with the third page and afterwards empties Rtf.
                Taste(F, "LstWahl_KeyPress", ChrW(13))
                Assert.Equal("", F.Rtf.Text)
                Assert.StartsWith("Die dritte Seite", File.ReadAllText(Datei))

                ' Ein leerer Name führt zurück zum Text.
                Lesen(F, "Die vierte Seite" & vbLf)
                ' An empty name cancels: the text returns and the file keeps the third page.
                Antworten.Enqueue("")
                F.CmdSpeichern.PerformClick()
                Assert.True(F.Rtf.Visible)
                Assert.StartsWith("Die dritte Seite", File.ReadAllText(Datei))
            End Sub)
    End Sub

    <Fact>
    Public Sub Einstellungen_Enter_schreibt_Abbrechen_und_Escape_nicht()
        MitForm1(
            Sub(F)
                Dim Ini As String = Path.Combine(Programmordner, "Easyscanandread.ini")
                ' Abbrechen and Escape must both close the settings without writing the ini or
                ' changing Drehaktion, and must re-enable the buttons.
                For Each Schließen As Action In {Sub() F.cmdAbbrechen.PerformClick(), Sub() Escape(F)}
                    F.CmdEinstellungen.PerformClick()
                    F.LstEinstell.SelectedIndex = 3
                    Schließen()
                    Assert.False(F.LstEinstell.Visible)
                    Assert.True(F.CmdStart.Enabled)
                    Assert.Equal("11", File.ReadAllText(Ini))
                    Assert.Equal(1, Lies(F, "Drehaktion"))
                Next
                F.CmdEinstellungen.PerformClick()
                F.LstEinstell.SelectedIndex = 0
                ' Enter in the list saves like OK: entry 0 gives "00".
                Taste(F, "LstEinstell_KeyPress", ChrW(13))
                Assert.Equal("00", File.ReadAllText(Ini))
                Assert.Equal(0, Lies(F, "Drehaktion"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Escape_aus_der_Dateiliste_und_nach_abgebrochenem_Ordnerdialog()
        Dim Ordner As String = NeuerOrdner("Escape")
        ' The one-byte seite.png is no valid image, but listing it needs only the name.
        File.WriteAllBytes(Path.Combine(Ordner, "seite.png"), {0})
        MitForm1(
            Sub(F)
                Rufe(F, "ZeigDateiListe", Ordner)
                ' Aus der Liste zurück in den Ordnerdialog, der abgebrochen wird; das nächste
                ' Escape vergisst nur den Abbruch.
                Antworten.Enqueue(DialogResult.Cancel)
                ' Escape from the list reopens the folder dialog, and its Cancel answer is the
                ' only recorded dialog.
                Escape(F)
                Assert.Single(Meldungen)
                Assert.False(F.LstBox.Visible)
                ' The next Escape must not end the program, so Beendet stays None.
                Escape(F)
                Assert.Equal(CloseReason.None, Beendet)
            End Sub)
    End Sub
End Class
