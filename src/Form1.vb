' Die Texterkennung von Grafiken basiert auf Tesseract 3.2!
' -----------------------------------------------------------
' Für den Scanner wird das WIA-Paket benötigt! Dies muss als 
' Projektreferenz hinzugefügt werden. Es liegt im syswow64-Verzeichnis und
' wird  wia_vb.dll oder wia_vbnet.dll genannt. Es muss ggf. auch im 
' GAC eingetragen sein (Global Assembly Cache)!
'
Imports System.ComponentModel

Public Class Form1

#Region "Konstanten"
    ''' <summary>
    ''' BWG and BWWG are the notices Lesen shows before it reads a rotated page again. UT is shown
    ''' when no further rotation follows.
    ''' </summary>
    Private Const BWG As String = "Blatt wird gedreht und neu gelesen ..."
    Private Const BWWG As String = "Blatt wird wieder gedreht und neu gelesen ..."
    Private Const Backslash As String = "\"
    ''' <summary>
    ''' ZeigDateiListe tests each file extension as a substring of this chain, so the five lowercase
    ''' extensions listed here all pass the filter.
    ''' </summary>
    Private Const ErwKette As String = ".bmp.jpeg.jpg.png.tif"
    ''' <summary>
    ''' Lesen counts these as the valid characters inside a token. Other punctuation counts as
    ''' invalid. For example, "Wort," has 4 valid characters out of 5.
    ''' </summary>
    Private Const gZ As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-()äöüÄÖÜß"
    Private Const IniDatei As String = "Easyscanandread.ini"
    Private Const lz As String = " " 'Leerzeichen
    Private Const lzz As String = "  " 'Leerzeichen
    Private Const MB As String = "Lese Seite ..."
    ''' <summary>
    ''' Joins file name, size and date in each LstBox entry. LstBox_KeyPress cuts an entry at the
    ''' first occurrence of this sequence to get the file name back, so a name containing it would
    ''' be cut there.
    ''' </summary>
    Private Const TrennElement As String = "  **  "
    Private Const UT As String = "Ungenügende Texterkennung!"
    Private Const VGroß As String = "ÄÖÜAEIOU"
    Private Const VKlein As String = "äöüaeiou"
    Private Const KGroß As String = "ABCDFGHJKLMNPQRSTVWXYZ"
    Private Const kKlein As String = "abcdfghjklmnpqrstvwxyzß"
    ''' <summary>
    ''' Sound names without a folder; Snd puts Pp in front of them.
    ''' </summary>
    Private Const RTon As String = "Ruhe.wav"
    Private Const sZeichen As String = ",.;)]}"
    Private Const WTon As String = "wartenscan.wav"
    Private Const Zahl As String = "0123456789"
#End Region

#Region "Sonstige Variablen"
    ''' <summary>
    ''' Holds the selected index of LstEinstell (0 to 3) and the second character of the ini file.
    ''' Lesen uses it to choose the rotation strategy, and TimeConsumingOperation uses it to choose
    ''' the Tesseract call.
    ''' </summary>
    Private Drehaktion As Integer = 0
    ''' <summary>
    ''' Counts the failed reading passes of the current page. It is reset to 0 before each new read
    ''' and whenever text is shown or saved.
    ''' </summary>
    Private Durchlauf As Integer
    Dim blSuccess As Boolean
    Private Eingabe As String = ""
    Private Eingabe0 As String = ""
    Private Einlesen As String = ""
    Private Erw As String
    Private IniString As String
    ''' <summary>
    ''' Set when the folder dialog is cancelled, so that the next Escape only clears this flag.
    ''' </summary>
    Private KommeVonOrdneransicht As Boolean
    ''' <summary>
    ''' True while a page chosen from the file list is read or shown, so that Escape leads back to
    ''' that list.
    ''' </summary>
    Private GrafikLesen As Boolean
    ''' <summary>
    ''' The folder last taken from FolderBrowserDialog1. It is also the start folder the next time
    ''' the dialog opens.
    ''' </summary>
    Private Pfad As String = "c:\"
    ''' <summary>
    ''' The startup folder, given a trailing backslash in Form1_Load. The helper programs, working
    ''' files, ini file and sounds are all expected here.
    ''' </summary>
    Private Pp As String = Application.StartupPath
    ''' <summary>
    ''' Folder for saved texts; it ends with a backslash once Form1_Load has run.
    ''' </summary>
    Private ppG As String = ""
    Private PpTif As String = ""
    ''' <summary>
    ''' Set by scanImage to the temporary file of the last scan, or to "" when nothing was scanned.
    ''' </summary>
    Private strTempImagePath As String = ""
    Private result As Boolean
    ''' <summary>
    ''' 0 or 1. It is mirrored in ChkAutoScan and in the first character of the ini file; 1 makes
    ''' CmdStart_Click start TimerWarten.
    ''' </summary>
    Private UseAutoScan As Integer
    ''' <summary>
    ''' The selected image file with its original case; it is the source of the working copy in
    ''' LstBox_KeyPress.
    ''' </summary>
    Private VollerDateiname As String
    ''' <summary>
    ''' The bitmap shown in PictureBox1; CmdStart_Click saves it as the working file scan.tif.
    ''' </summary>
    Private MyImage As Bitmap
#End Region

    Sub New()

        'Dies ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' CmdEnde is not touched, so it keeps whatever state it had.
    ''' </summary>
    Public Sub AlleCmdsAusschalten()
        ' --------------------------------------
        ' Allgemeine Funktion, die alle Buttons
        ' ausschaltet
        ' --------------------------------------
        CmdStart.Enabled = False
        CmdGrafik.Enabled = False
        CmdSpeichern.Enabled = False
        CmdEinstellungen.Enabled = False
    End Sub
    ''' <summary>
    ''' Speichern stays off because the text is either saved already or not there yet. Escape from
    ''' the text view turns it back on when Rtf holds text.
    ''' </summary>
    Public Sub AlleCmdsEinschaltenaußerSpeichern()
        ' --------------------------------------
        ' Allgemeine Funktion, die alle Buttons
        ' außer Speichern einschaltet
        ' --------------------------------------
        CmdStart.Enabled = True
        CmdGrafik.Enabled = True
        CmdSpeichern.Enabled = False
        CmdEinstellungen.Enabled = True
        CmdEnde.Enabled = True
    End Sub
    Private Sub Anhängen()
        ' ----------------------------------------------------
        ' Hier wird die aktuelle Seite an eine bestehende
        ' Datei angehängt!
        ' ----------------------------------------------------
        Dim Ausgabe As String = Rtf.Text          ' Inhalt der aktuellen Seite holen
        Ausgabe = Replace(Ausgabe, Chr(10), vbCrLf) ' ÜBERRASCHEND!
        ' aber ohne Replace werden beim Ausdruck weitere Zeilen ab C(10) abgeschnitten
        Dim F As Integer = FreeFile()
        ' Append mode adds to the end of the file named by Eingabe, which is the full path built
        ' in CmdSpeichern_Click.
        FileOpen(F, Eingabe, OpenMode.Append)
        ' A marker line separates each appended page from the text before it.
        Print(F, ControlChars.CrLf & "::: nächste Seite :::" & ControlChars.CrLf)
        Print(F, Ausgabe)
        FileClose(F)
        Rtf.Visible = False
        ' Remembered so that the next save dialog proposes the same file; CmdSpeichern_Click
        ' strips the folder part again.
        Eingabe0 = Eingabe
        ' ---------------------------------------------------
        ' alle Buttons einschalten aber auch den aktiven
        ' ---------------------------------------------------
        AlleCmdsEinschaltenaußerSpeichern()    ' gültig auch für alle anderen
        CmdStart.Focus()
    End Sub
    ''' <summary>
    ''' KeyPreview is set on the form, so Escape reaches this handler whichever control has focus.
    ''' Escape steps back one level from the save choice, image list, folder view, text view or
    ''' settings. On the start screen it quits the program.
    ''' </summary>
    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' ==========================================================
        ' Hier wird die Escape-Taste ausgewertet
        ' ---------------------------------------------------------
        If e.KeyCode = Keys.Escape Then

            ' Falls vorher aus dem Ordneranzeigen-Menü heraus
            ' dirigiert wurde und nur noch gelesen werden soll,
            ' dann ist jetzt sofort Schluss!
            If KommeVonOrdneransicht = True Then
                ' This Escape does nothing else, so cancelling the folder dialog does not fall
                ' through to quitting.
                KommeVonOrdneransicht = False
            Else
                ' Any Escape that steps back also ends the retry count of the current page.
                Durchlauf = 0
                ' The order of these tests decides which view closes. The save choice lies over
                ' the text, so it is checked first, and the start screen is reached only when no
                ' other view is open.
                If LstWahl.Visible = True Then
                    ' Aus der Auswahl beim Speichern zurück zum Text
                    LstWahl.Visible = False
                    Rtf.Visible = True
                    Rtf.Focus()
                ElseIf GrafikLesen = True Then
                    Me.Focus()
                    LstBox.Visible = True
                    LstBox.Show()
                    LstBox.Focus()
                    GrafikLesen = False
                    Rtf.Visible = False
                ElseIf LstBox.Visible = True Then
                    ' Escape in the file list reopens the folder dialog instead of returning to
                    ' the start screen.
                    ZeigOrdner()
                ElseIf Rtf.Visible = True Then
                    Durchlauf = 0
                    CmdEnde.Enabled = True
                    CmdGrafik.Enabled = True
                    CmdSpeichern.Enabled = True
                    ' Saving is offered only when there is recognised text.
                    If Rtf.Text = "" Then
                        CmdSpeichern.Enabled = False
                    End If
                    CmdStart.Enabled = True
                    CmdEinstellungen.Enabled = True
                    CmdStart.Focus()
                    Rtf.Visible = False
                ElseIf LstEinstell.Visible = True Then
                    ChkAutoScan.Visible = False
                    cmdAbbrechen.Visible = False
                    CmdOk.Visible = False
                    LstEinstell.Visible = False
                    AlleCmdsEinschaltenaußerSpeichern()
                    CmdStart.Focus()
                Else
                    ' Reached only when no list, text or settings view is visible.
                    Application.Exit()
                End If
            End If
        End If
    End Sub
    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' --------------------------------------------------------
        ' Auffangen eines Pfads, der folgendermaßen aussieht:
        '
        '                        \bin\debug
        '
        ' und somit das Programm eigentlich gar nicht laufen 
        ' kann, da ein "/" fehlt! Dieser Merkwürdiges geschieht bei:
        '
        '           Projekt ==> Eigenschaften ==> Debug
        '                       == ja, VB setzt auch "debug"
        '                          als Unterordner an das Ziel des *.exe
        '                          und sucht dann in \debug\tessdata und
        '                          findet das dann alles NICHT!
        '                          Wenn also hier \debug steht, ein \
        '                          davor einsetzen!
        ' --------------------------------------------------------
        LblHallo.Text = "Willkommen bei EasyScan. (C) Max Mustermann, Musterstadt" & vbCrLf & _
                        "Noch nie war eine OCR-software so einfach und dennoch Alltagstauglich!" & vbCrLf & _
                        "Als Grafikdateien werden BMP, JPEG, JPG und TIF verarbeitet!" & vbCrLf & vbCrLf & _
                        "Bei Anregungen und Fragen bitte Mail an: info@beispiel.example"
        ' The order matters: an item's index is the Drehaktion value stored in the ini file and
        ' tested in Lesen and TimeConsumingOperation.
        LstEinstell.Items.Add("Keine Seitenlagen- und Spaltenerkennung")
        LstEinstell.Items.Add("Dokument einmalig um 180 Grad drehen")
        LstEinstell.Items.Add("Dokument dreimal um jeweils 90 Grad drehen")
        LstEinstell.Items.Add("Dokument drehen inklusive Spaltenerkennung")
        ' LstWahl_KeyPress tests these indexes: 0 appends, 1 overwrites and 2 cancels.
        LstWahl.Items.Add("Datei existiert schon! Aktuelle Seite anhängen?")
        LstWahl.Items.Add("Existierende Datei überschreiben?")
        LstWahl.Items.Add("Speichern abbrechen?")
        LstWahl.SelectedIndex = 0

        If LCase(Pp) = "c:\d\easyscanandread\bin\debug" Then
            Pp = "c:\dww"
        End If
        ' Needed because convert.exe and tesseract.exe are started with bare file names. They
        ' therefore read and write scan.* and scan.txt in the current folder, which must be Pp.
        ChDir(Pp)

        ' -------------------------------------------------------
        ' Es ist so, dass das Ziel immer den Backslash 
        ' braucht, weil die Quelle immer ohne Backslash
        ' angesetzt ist!
        ' -------------------------------------------------------
        If Not Pp.EndsWith(Backslash) Then
            Pp = Pp & Backslash
        End If

        ' ppG and PpTif are built from Pp only after the trailing backslash is ensured.
        ppG = Pp & "Gespeicherte Texte"
        PpTif = Pp & "scan.tif"
        ' Creating the folder here means saving never fails because the target folder is missing.
        If My.Computer.FileSystem.DirectoryExists(ppG) = False Then
            My.Computer.FileSystem.CreateDirectory(ppG)
        End If
        ppG = ppG & Backslash

        ' Creating tessdata does not supply the language files; the checks below still end the
        ' program when they are missing.
        If My.Computer.FileSystem.DirectoryExists(Pp & "tessdata") = False Then
            My.Computer.FileSystem.CreateDirectory(Pp & "tessdata")
        End If
        ' Each missing helper file jumps to beendung, which closes the form before the main screen
        ' is used.
        If My.Computer.FileSystem.FileExists(Pp & "tesseract.exe") = False Then
            MsgBox("Die Systemdatei Tesseract.exe fehlt!")
            GoTo beendung
        End If
        If My.Computer.FileSystem.FileExists(Pp & "\tessdata\deu.traineddata") = False Then
            MsgBox("Die Systemdatei in Unterordner \tessdata\deu.traineddata fehlt!")
            GoTo beendung
        End If
        If My.Computer.FileSystem.FileExists(Pp & "\tessdata\eng.traineddata") = False Then
            MsgBox("Die Systemdatei in Unterordner \tessdata\eng.traineddata fehlt!")
            GoTo beendung
        End If
        If My.Computer.FileSystem.FileExists(Pp & "convert.exe") = False Then
            MsgBox("Die Systemdatei convert.exe fehlt!")
            GoTo beendung
        End If
' Target of the jump taken when the ini file holds an invalid rotation value; the default file is
' then written again.
selber:
        ' The default content "11" means automatic scanning is on and the page is turned three
        ' times.
        If My.Computer.FileSystem.FileExists(Pp & IniDatei) = False Then
            Dim F As Integer = FreeFile()
            FileOpen(F, Pp & IniDatei, OpenMode.Output)

            ' -----------------------------------------------------------
            ' Im ersten Zeichen steht '0 oder 1', ob die Einstellungen
            ' des Scanners berücksichtigt werden sollen, an zweiter
            ' Stelle folgt die Zahl für die Drehaktion.
            ' 11 = Einstellungen des Scanners aufheben und 3-fach drehen
            ' -----------------------------------------------------------
            Print(F, "11")
            FileClose(F)
        End If
        Dim IniNummer As Integer = FreeFile()
        FileOpen(IniNummer, Pp & IniDatei, OpenMode.Input)
        ' LOF gives the file length, so InputString reads the whole file as one string.
        IniString = InputString(IniNummer, LOF(IniNummer))
        FileClose(IniNummer)
        ' Only the first two characters count; for example, "13xyz" becomes "13".
        If Len(IniString) > 2 Then
            IniString = IniString.Remove(2)
        End If
        ' ----------------------------------------------
        ' Inhalt der Ini-Datei auswerten
        ' ----------------------------------------------
        If IniString.StartsWith(0) Then
            UseAutoScan = 0
        Else
            UseAutoScan = 1
        End If
        UseAutoScan = 0
        ' Example: "02" becomes "2", so Drehaktion is 2. A character that is not a digit gives Val
        ' 0.
        IniString = IniString.Remove(0, 1)
        Drehaktion = Val(IniString)
        ' Example: "17" gives 7. The ini file is deleted, the code jumps back to selber, "11" is
        ' written, and Drehaktion ends as 1.
        If Drehaktion > 3 Then
            My.Computer.FileSystem.DeleteFile(Pp & IniDatei)
            GoTo selber
        End If
        ' Keeps the settings list in step with the value just read.
        LstEinstell.SelectedIndex = Drehaktion
        ' ------------------------------------------------------------
        ' Sprung hierhin, wenn irgendwo eine fehlende Datei vermerkt
        ' wurde und abstürzen müßte
        ' ------------------------------------------------------------
        Exit Sub
' Reached only from the checks for missing files.
beendung:
        Me.Close()
        Application.Exit()
    End Sub
    Private Sub CmdEinstellungen_Click(sender As Object, e As EventArgs) Handles CmdEinstellungen.Click
        ' ----------------------------------------------------------
        ' Durch Klick auf ‚Einstellungen‘ kann der Nutzer
        ' selbst festlegen, wie oft eine gelesene 
        ' Seite gedreht werden soll, um die möglichst größte
        ' Anzahl von erkennbaren Buchstaben durch die 
        ' Passage dieser zu erhalten.
        ' ----------------------------------------------------------
        CmdStart.Enabled = False
        CmdGrafik.Enabled = False
        CmdEnde.Enabled = False
        CmdEinstellungen.Enabled = False
        ' The welcome text is removed for the rest of the session.
        LblHallo.Dispose()
        ' The integer maps onto CheckState: 0 is Unchecked and 1 is Checked.
        ChkAutoScan.CheckState = UseAutoScan
        cmdAbbrechen.Visible = True
        CmdOk.Visible = True
        LstEinstell.Visible = True
        LstEinstell.Focus()
    End Sub
    Private Sub EinstellungenSpeichern()
        ' ---------------------------------------
        ' Hier werden die Werte aus der
        ' Einstell-Konfiguration in eine INI-
        ' Datei abgelegt
        ' ---------------------------------------
        Dim F As Integer = FreeFile()
        FileOpen(F, Pp & IniDatei, OpenMode.Output)
        ' -----------------------------------------------------------
        ' Im ersten Zeichen steht '0 = alte Scanner-Konfiguration
        ' oder '1', ob die Einstellungen
        ' des Scanners berücksichtigt werden sollen, an zweiter
        ' Stelle folgt die Zahl für die Drehaktion.
        ' 11 = Einstellungen des Scanners aufheben und 3-fach drehen
        ' -----------------------------------------------------------
        If ChkAutoScan.Checked = True Then
            UseAutoScan = 1
        Else
            UseAutoScan = 0
        End If
        ' Writes two characters. For example, a ticked box and the fourth list item give "13",
        ' which Form1_Load splits again.
        Print(F, UseAutoScan & LstEinstell.SelectedIndex.ToString())
        FileClose(F)
        ' Takes effect for the next page without a restart.
        Drehaktion = LstEinstell.SelectedIndex
    End Sub
    Private Sub CmdEnde_Click(sender As Object, e As EventArgs) Handles CmdEnde.Click
        ' End stops the process at once after the exit request.
        Application.Exit()
        End
    End Sub
    Private Sub CmdGrafik_Click(sender As Object, e As EventArgs) Handles CmdGrafik.Click
        LblHallo.Dispose()
        CmdEnde.Enabled = False
        CmdGrafik.Enabled = False
        CmdSpeichern.Enabled = False
        CmdStart.Enabled = False
        CmdEinstellungen.Enabled = False
        ' All buttons stay off until a file is read or the dialog is cancelled; ZeigOrdner then
        ' restores them.
        ZeigOrdner()
        Exit Sub
    End Sub
    Private Sub CmdSpeichern_Click(sender As Object, e As EventArgs) Handles CmdSpeichern.Click
        ' InputBox returns "" on Cancel, so Cancel and empty input both lead back to the text.
        Eingabe = InputBox("", "Scanergebnis speichern unter:", Eingabe0)
        Eingabe = Trim(Eingabe)
        ' ----------------------------------------------------
        ' Für den ersten Aufruf: Pfadattribut eliminieren
        ' ----------------------------------------------------
        If Eingabe = "" Then
            Rtf.Focus()
        Else
            ' Example: "D:\Briefe\Antwort" has its last backslash at position 10, so Remove(0, 10)
            ' leaves "Antwort", which becomes "Antwort.txt".
            Dim F As Integer = InStrRev(Eingabe, Backslash)
            If F > 0 Then Eingabe = Eingabe.Remove(0, F)
            If Not LCase(Eingabe).EndsWith(".txt") Then Eingabe = Eingabe & ".txt"
            ' Texts are always saved in ppG, whatever folder was typed.
            Eingabe = ppG & Eingabe
            ' An existing file opens the choice list; a new name is written directly through
            ' Überschreiben.
            If My.Computer.FileSystem.FileExists(Eingabe) Then
                Rtf.Visible = False
                LstWahl.Visible = True
                LstWahl.Show()
                LstWahl.Focus()
            Else
                Überschreiben()
            End If
        End If
    End Sub
    Private Sub CmdStart_Click(sender As Object, e As EventArgs) Handles CmdStart.Click
        LblHallo.Dispose()
        LblHallo.Visible = False

        If UseAutoScan = 1 Then TimerWarten.Enabled = True

        ' --------------------------------------------------------------
        ' Einlesen enthält am Ende der Scan-Aktivitäten den 
        ' Dateinamen, unter dem das Bild zu finden ist
        ' --------------------------------------------------------------
        Einlesen = scanImage()
        ' Lets the form repaint after the scanner dialog has closed.
        Application.DoEvents()
        ' --------------------------------------------------------------
        ' Falls kein Bild erfaßt wurde, dann wird die Erledigungs-
        ' meldung des Scanvorganges trotzdem abgesetzt
        ' --------------------------------------------------------------
        If Einlesen = String.Empty Then
            Snd(RTon)
            Exit Sub
        End If

        ' Loads the scan into MyImage; this must come before the Save below, which writes MyImage.
        ' The picture is shown at 900 by 1200 pixels.
        Call ShowMyImage(strTempImagePath, 900, 1200)

        AlleCmdsAusschalten()
        Me.Focus()
        LblMoment.Text = MB
        LblMoment.Visible = True
        LblMoment.Focus()

        ' -----------------------------------------------
        ' Erzeugung dekodierbarer Bild-Datei und herein-
        ' springen in Lesen
        ' -----------------------------------------------
        If My.Computer.FileSystem.FileExists(PpTif) Then
            ' Removes the working file of the previous page before the new one is written.
            My.Computer.FileSystem.DeleteFile(PpTif)
        End If
        ' Makes Tesseract and the rotation in Lesen work on scan.tif.
        Erw = ".tif"
        ' libgdiplus does not map the backslash in PpTif, so the path is given with the system's
        ' separator.
        MyImage.Save(PpTif.Replace(Backslash, IO.Path.DirectorySeparatorChar))

        ' A new page starts with no failed passes.
        Durchlauf = 0

        ' The 60000 arrives in DoWork as e.Argument. When the worker completes, Lesen evaluates
        ' the result.
        BackgroundWorker1.RunWorkerAsync(60000)
    End Sub
    Private Sub Lesen()
        ' Ausgabe holds the raw and then the corrected text; Ausgabe0 collects the filtered
        ' tokens.
        Dim Ausgabe As String = ""
        Dim Ausgabe0 As String = ""
        Dim FF As Integer
        Dim z, i As Integer
        Dim Ergebnis(50) As Boolean
        Dim Sachverhalt As Boolean

        Try

            ' -------------------------------------------------
            ' Eingelesene Grafik jetzt auslesen und nach dem 
            ' Ergebnis in RTF-Box schmeißen (nur Text!)
            ' -------------------------------------------------
            Dim F As Integer = FreeFile()
            ' Tesseract was given the output base "scan", so its text lies in scan.txt in Pp.
            FileOpen(F, Pp & "scan.txt", OpenMode.Binary)
            Ausgabe = InputString(F, LOF(F))
            FileClose(F)

            ' Surrounds each line feed with spaces. This makes each line feed its own token in the
            ' space-splitting loop below, so the line structure survives the filter.
            Ausgabe = Replace(Ausgabe, Chr(10), " " & Chr(10) & " ")
            ' A binary read turns each multi-byte character of Tesseract's UTF-8 output into
            ' several characters. These replacements turn the known sequences back into umlauts, ß
            ' and the euro sign.
            Ausgabe = Replace(Ausgabe, "Ã¤", "ä")
            Ausgabe = Replace(Ausgabe, "Ã¥", "ä")
            Ausgabe = Replace(Ausgabe, "Ã¶", "ö")
            Ausgabe = Replace(Ausgabe, "Ã¼", "ü")
            Ausgabe = Replace(Ausgabe, "Ã„", "Ä")
            Ausgabe = Replace(Ausgabe, "Ã–", "Ö")
            Ausgabe = Replace(Ausgabe, "Ãœ", "Ü")
            Ausgabe = Replace(Ausgabe, "ÃŸ", "ß")
            Ausgabe = Replace(Ausgabe, "Ãª", "€") 'Euroschild

            Ausgabe = Replace(Ausgabe, "Ã" & Chr(160), "ä")
            Ausgabe = Replace(Ausgabe, "ï¬‚", "fl")
            Ausgabe = Replace(Ausgabe, "ï¬‚", "r")
            Ausgabe = Replace(Ausgabe, "Ä±", "r")
            Ausgabe = Replace(Ausgabe, "ï¬" & ChrW(&H81), "ft")
            ' Fixed corrections for misreadings that recur. The order matters where one pattern
            ' contains another. For example, "Terlzert" must come before "Terl"; otherwise it
            ' would become "Teilzert" and the longer pattern would never match.
            Ausgabe = Replace(Ausgabe, " ftnd", " find")
            Ausgabe = Replace(Ausgabe, " [(", " K")
            Ausgabe = Replace(Ausgabe, " lch", " ich")
            Ausgabe = Replace(Ausgabe, " lhn", " ihn")
            Ausgabe = Replace(Ausgabe, " lhr", " ihr")
            Ausgabe = Replace(Ausgabe, " lnfo", " info")
            Ausgabe = Replace(Ausgabe, " lng", " ing")
            Ausgabe = Replace(Ausgabe, " lnh", " inh")
            Ausgabe = Replace(Ausgabe, "â€" & Chr(160), "t")
            Ausgabe = Replace(Ausgabe, "Birgrt", "Birgit")
            Ausgabe = Replace(Ausgabe, "e||e", "Völk")
            Ausgabe = Replace(Ausgabe, "E|N", "EIN")
            Ausgabe = Replace(Ausgabe, "enrv", "erw")
            Ausgabe = Replace(Ausgabe, "ervv", "erw")
            Ausgabe = Replace(Ausgabe, "ftnanz", "finanz")
            Ausgabe = Replace(Ausgabe, "ftnd", "find")
            Ausgabe = Replace(Ausgabe, "ftng", "fing")
            Ausgabe = Replace(Ausgabe, "ftns", "fins")
            Ausgabe = Replace(Ausgabe, "Köin", "Köln")
            Ausgabe = Replace(Ausgabe, "laqe", "lage")
            Ausgabe = Replace(Ausgabe, "lnfekt", "infekt")
            Ausgabe = Replace(Ausgabe, "Mrnrs", "Minis")
            Ausgabe = Replace(Ausgabe, "n/v", "rw")
            Ausgabe = Replace(Ausgabe, "ozn", "orn")
            Ausgabe = Replace(Ausgabe, "sichemnq", "sicherung")
            Ausgabe = Replace(Ausgabe, "Srem", "Siem")
            Ausgabe = Replace(Ausgabe, "tätiq", "tätig")
            Ausgabe = Replace(Ausgabe, "Terefax", "Telefax")
            Ausgabe = Replace(Ausgabe, "Terlzert", "Teilzeit")
            Ausgabe = Replace(Ausgabe, "Terl", "Teil")
            Ausgabe = Replace(Ausgabe, "Tetef", "Telef")
            Ausgabe = Replace(Ausgabe, "titei", "titel")
            Ausgabe = Replace(Ausgabe, "Vgr", "Ver")

            Ausgabe = Replace(Ausgabe, "vlce", "vice")
            Ausgabe = Replace(Ausgabe, "vrce", "vice")
            Ausgabe = Replace(Ausgabe, "Vlft", "Wi")
            Ausgabe = Replace(Ausgabe, "v|", "vl")
            Ausgabe = Replace(Ausgabe, "V|", "VL")
            Ausgabe = Replace(Ausgabe, "Vöik", "Völk")

            ' The six-letter pattern comes before "vvvv.", which it contains; otherwise it would
            ' be only partly replaced.
            Ausgabe = Replace(Ausgabe, "vvvvvv.", "www.")
            Ausgabe = Replace(Ausgabe, "vvvv.", "ww.")
            Ausgabe = Replace(Ausgabe, "vvwvv.", "ww.")
            Ausgabe = Replace(Ausgabe, "vwvw.", "www.")
            Ausgabe = Replace(Ausgabe, "waitung", "waltung")
            Ausgabe = Replace(Ausgabe, "wo|f", "wolf")
            Ausgabe = Replace(Ausgabe, "wvvw.", "www.")

            ' ------------------------------------------
            ' Hier erfolgt die eigentliche Korrektur:
            ' Wird innerhalb eines mit Blank getrennten
            ' Wortes die Anzahl der gültigen Zeichen
            ' unterschritten, ist es kein gültiges
            ' Wort!
            ' ------------------------------------------
            Dim txtMit As String
            ' trennc is the position of the next space, and 0 when no space is left.
            Dim trennc As Integer
            txtMit = ""
            trennc = 0

            Dim Wortanzahl As Integer

            ' Start position of the current token, counted from 1 as InStr and Mid expect.
            Dim Wortanfang As Integer = 1
            Dim lang As Integer

            ' --------------------------------------
            ' Zähler der gültigen Zeichen im Wort
            ' --------------------------------------
            Dim Gutzahl1 As Integer = 0
            Dim Bezug As Single
            ' Each pass takes the text from Wortanfang up to the next single space as one token.
            ' Wortanzahl counts every token found this way, line-feed tokens included, and is
            ' later compared with 30.
            Do
                ' Searches for a single space from Wortanfang onward.
                trennc = InStr(Wortanfang, Ausgabe, lz)
                If trennc > 0 Then
                    ' Two adjacent spaces give an empty token. It has no valid characters and
                    ' stays empty.
                    txtMit = Mid(Ausgabe, Wortanfang, trennc - Wortanfang)
                    Wortanzahl = Wortanzahl + 1
                End If
                ' The next search starts just after the space found.
                Wortanfang = trennc + 1
                ' Line-feed tokens skip the filter and are kept as they are.
                If txtMit <> vbLf Then
                    Gutzahl1 = 0
                    For lang = 1 To Len(txtMit)
                        If gZ.Contains(Mid(txtMit, lang, 1)) Then
                            Gutzahl1 = Gutzahl1 + 1
                        End If
                    Next lang
                    ' Int cuts the fraction, so the needed count is floor(length × 0.66).
                    ' Examples: length 5 gives 3.3, so 3 valid characters are needed; length 2
                    ' needs 1; length 1 needs 0.
                    Bezug = Len(txtMit) * 0.66
                    Bezug = Int(Bezug)
                    ' ------------------------------------------------------------
                    ' Sind weniger als zwei Drittel der Zeichen gültig, wird
                    ' das Wort verworfen
                    ' ------------------------------------------------------------
                    If Gutzahl1 < Bezug Then
                        txtMit = ""
                    End If
                    ' ------------------------------------------------
                    ' Mindestens ein gültiges Zeichen muß es geben,
                    ' damit es als Wort gelten kann!
                    ' ------------------------------------------------
                    If Gutzahl1 = 0 Then
                        txtMit = ""
                    End If
                End If
                ' A dropped token still adds a space; the loop below removes the doubled spaces
                ' this creates.
                Ausgabe0 = Ausgabe0 & txtMit & lz
            Loop Until trennc <= 0

            ' --------------------------------------------------------------------------------
            ' Weg mit doppelten Leerzeichen!
            ' --------------------------------------------------------------------------------
            Do While InStr(Ausgabe0, lzz) > 0
                Ausgabe0 = Replace(Ausgabe0, lzz, lz)
            Loop

            ' -------------------------------------
            ' Beseitigung vor Zeilenumbruch
            ' -------------------------------------
            Ausgabe0 = Replace(Ausgabe0, " " & Chr(10), Chr(10))
            ' ----------------------------
            ' Auch am Zeilenanfang
            ' ----------------------------
            Ausgabe0 = Replace(Ausgabe0, Chr(10) & " ", Chr(10))
            Ausgabe0 = Replace(Ausgabe0, Chr(10) & " ", Chr(10))
            ' Merges pairs of line feeds, so blank lines left by dropped lines shrink.
            Ausgabe0 = Replace(Ausgabe0, Chr(10) & Chr(10), Chr(10))
            Ausgabe = Ausgabe0

            ' The end-of-reading sound plays whether the text is kept or the page is read again.
            Snd(Pp & RTon)
            LblMoment.Visible = False
            ' Fewer than 4 characters counts as an empty page. The minute in the message matches
            ' the 60-second wait for Tesseract.
            If Len(Ausgabe) < 4 Then
                MsgBox("Leerseite oder nach einer Minute keine Texterkennung!", MsgBoxStyle.Exclamation)
                ' After a scan the buttons come back; from the file list the list stays in use.
                If LstBox.Visible = False Then AlleCmdsEinschaltenaußerSpeichern()
                CmdStart.Focus()
                Exit Sub
            End If

            ' Each entry tests whether a common German word or fragment appears anywhere, even
            ' inside another word; "an" matches in "Mann". A fragment counts once however often it
            ' occurs.
            Ergebnis(1) = InStr(LCase(Ausgabe), "an") <> 0
            Ergebnis(2) = InStr(LCase(Ausgabe), "bei") <> 0
            Ergebnis(3) = InStr(LCase(Ausgabe), "sich") <> 0
            Ergebnis(4) = InStr(LCase(Ausgabe), "das") <> 0
            Ergebnis(5) = InStr(LCase(Ausgabe), "den") <> 0
            Ergebnis(6) = InStr(LCase(Ausgabe), "für") <> 0
            Ergebnis(7) = InStr(LCase(Ausgabe), "gegen") <> 0
            Ergebnis(8) = InStr(LCase(Ausgabe), "hat") <> 0
            Ergebnis(9) = InStr(LCase(Ausgabe), "ihr") <> 0
            Ergebnis(10) = InStr(LCase(Ausgabe), "jetzt") <> 0
            Ergebnis(11) = InStr(LCase(Ausgabe), "kann") <> 0
            Ergebnis(12) = InStr(LCase(Ausgabe), "las") <> 0
            Ergebnis(13) = InStr(LCase(Ausgabe), "man") <> 0
            Ergebnis(14) = InStr(LCase(Ausgabe), "nicht") <> 0
            Ergebnis(15) = InStr(LCase(Ausgabe), "oder") <> 0
            Ergebnis(16) = InStr(LCase(Ausgabe), "so") <> 0
            Ergebnis(17) = InStr(LCase(Ausgabe), "voll") <> 0
            Ergebnis(18) = InStr(LCase(Ausgabe), "der") <> 0
            Ergebnis(19) = InStr(LCase(Ausgabe), "sie") <> 0
            Ergebnis(20) = InStr(LCase(Ausgabe), "mit") <> 0
            Ergebnis(21) = InStr(LCase(Ausgabe), "und") <> 0
            Ergebnis(22) = InStr(LCase(Ausgabe), "von") <> 0
            Ergebnis(23) = InStr(LCase(Ausgabe), "was") <> 0
            Ergebnis(24) = InStr(LCase(Ausgabe), "immer") <> 0
            Ergebnis(25) = InStr(LCase(Ausgabe), "stell") <> 0
            Ergebnis(26) = InStr(LCase(Ausgabe), "zu") <> 0
            Ergebnis(27) = InStr(LCase(Ausgabe), "tel") <> 0
            Ergebnis(28) = InStr(LCase(Ausgabe), "fax") <> 0
            Ergebnis(29) = InStr(LCase(Ausgabe), "herr") <> 0
            Ergebnis(30) = InStr(LCase(Ausgabe), "frau") <> 0
            Ergebnis(31) = InStr(LCase(Ausgabe), "int") <> 0
            Ergebnis(32) = InStr(LCase(Ausgabe), "dem") <> 0
            Ergebnis(33) = InStr(LCase(Ausgabe), "ist") <> 0
            Ergebnis(34) = InStr(LCase(Ausgabe), "ch") <> 0
            Ergebnis(35) = InStr(LCase(Ausgabe), "sch") <> 0
            Ergebnis(36) = InStr(LCase(Ausgabe), "ein") <> 0
            Ergebnis(37) = InStr(LCase(Ausgabe), "sein") <> 0
            z = 0

            ' z becomes the number of the 37 fragments present, between 0 and 37.
            For i = 1 To 37
                If Ergebnis(i) = True Then z = z + 1
            Next

            ' ----------------------------------------------------------------
            ' Weniger als 10 erkannte Wörter bei mehr als 30 Wörtern gilt
            ' als ungenügende Texterkennung
            ' ----------------------------------------------------------------
            Sachverhalt = z < 10 And Wortanzahl > 30

            ' A retry needs both few fragments and a long text. Example: 45 tokens with 7
            ' fragments retries; 20 tokens never retry, however poor the text.
            If Sachverhalt = True Then
                ' Counts this failed pass.
                Durchlauf = Durchlauf + 1
                Dim Hinweis As String = UT
                If Drehaktion > 0 Then Hinweis = BWG
                ' And binds tighter than Or, so this means (Durchlauf 2 and Drehaktion 1) or
                ' (Durchlauf 4 and Drehaktion 2). The last pass of these modes therefore shows UT.
                If Durchlauf = 2 And Drehaktion = 1 Or
                Durchlauf = 4 And Drehaktion = 2 Then Hinweis = UT
                If Drehaktion = 2 And Durchlauf = 2 Then Hinweis = BWWG
                Me.Focus()
                LblMoment.Text = Hinweis
                LblMoment.Visible = True
                LblMoment.Show()
                LblMoment.Focus()

                ' Example with Drehaktion 1: the first failure rotates 180° and reads again; the
                ' second failure shows the text. With 2 or 3, failures 1 to 3 each rotate 90°, and
                ' the fourth, after all four orientations, shows the text.
                Select Case Drehaktion
                    Case 0
                        Durchlauf = 0
                        GoTo Einklang
                    Case 1
                        If Durchlauf = 2 Then
                            Durchlauf = 0
                            GoTo Einklang
                        End If
                        Select Case Erw
                            Case ".bmp"
                                ' convert.exe overwrites the working file with the rotated image;
                                ' Shell waits up to 60 seconds for it.
                                FF = Shell("""convert.exe"" scan.bmp -rotate 180 scan.bmp", AppWinStyle.Hide, True, 60000)
                            Case ".jpg"
                                FF = Shell("""convert.exe"" scan.jpg -rotate 180 scan.jpg", AppWinStyle.Hide, True, 60000)
                            Case ".jpeg"
                                FF = Shell("""convert.exe"" scan.jpeg -rotate 180 scan.jpeg", AppWinStyle.Hide, True, 60000)
                            Case ".png"
                                FF = Shell("""convert.exe"" scan.png -rotate 180 scan.png", AppWinStyle.Hide, True, 60000)
                            Case ".tif"
                                FF = Shell("""convert.exe"" scan.tif -rotate 180 scan.tif", AppWinStyle.Hide, True, 60000)
                        End Select
                    Case 2, 3
                        If Durchlauf = 4 Then
                            Durchlauf = 0
                            GoTo Einklang
                        End If
                        Select Case Erw
                            Case ".bmp"
                                FF = Shell("""convert.exe"" scan.bmp -rotate 90 scan.bmp", AppWinStyle.Hide, True, 60000)
                            Case ".jpg"
                                FF = Shell("""convert.exe"" scan.jpg -rotate 90 scan.jpg", AppWinStyle.Hide, True, 60000)
                            Case ".jpeg"
                                FF = Shell("""convert.exe"" scan.jpeg -rotate 90 scan.jpeg", AppWinStyle.Hide, True, 60000)
                            Case ".png"
                                FF = Shell("""convert.exe"" scan.png -rotate 90 scan.png", AppWinStyle.Hide, True, 60000)
                            Case ".tif"
                                FF = Shell("""convert.exe"" scan.tif -rotate 90 scan.tif", AppWinStyle.Hide, True, 60000)
                        End Select
                    Case Else
                End Select

                ' Reads the rotated file again. On completion Lesen runs once more with Durchlauf
                ' kept.
                BackgroundWorker1.RunWorkerAsync(60000)
                Exit Sub
            End If
' Reached when recognition is good enough or the retries are used up; in the latter case the poor
' text is still shown.
Einklang:
            CmdSpeichern.Enabled = True
            Rtf.Text = Ausgabe
            Rtf.SelectionStart = 0
            Rtf.Visible = True
            Rtf.Focus()
            LblMoment.Visible = False
            ' Hides the file list so the text is visible; GrafikLesen stays set so that Escape can
            ' return to the list.
            LstBox.Visible = False
        Catch ex As Exception
            ' Any error while reading or processing scan.txt ends here. The buttons come back
            ' unless the file list is in use.
            Snd(Pp & RTon)
            LblMoment.Visible = False
            If LstBox.Visible = False Then AlleCmdsEinschaltenaußerSpeichern()
            MsgBox(Err.Description)
        End Try

    End Sub
    Private Sub LstBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LstBox.KeyPress
        Dim Grafikname As String
        ' Backspace (8) reopens the folder dialog, Enter (13) and Space (32) read the selected
        ' file, and all other keys are ignored.
        Select Case Asc(e.KeyChar)
            Case 8
                ZeigOrdner() : Exit Sub
            Case 13, 32
                GoTo Auswertung   ' Bei ENTER oder LEERTASTE
            Case Else : Exit Sub
        End Select
        Exit Sub
Auswertung:
        ' The list keeps the focus while a page is read, so Enter may come again before the
        ' worker is done.
        If BackgroundWorker1.IsBusy Then Exit Sub
        LblHallo.Dispose()
        LblHallo.Visible = False
        Dim P As Integer
        ' Example: the entry "Brief.PNG  **  45KB  …" yields P at the first blank of the
        ' separator, so Remove(P - 1) leaves Pfad & "\Brief.PNG".
        Grafikname = Pfad & Backslash & LstBox.SelectedItem
        P = InStr(Grafikname, TrennElement)
        Grafikname = Grafikname.Remove(P - 1)
        ' The file is copied from the path as chosen. Lowercasing lets Erw match the lowercase
        ' Select Case labels in Tesseract and Lesen, and the comparison with the working file
        ' names below.
        VollerDateiname = Grafikname
        Grafikname = Grafikname.ToLower
        ' For "brief.png" the part from the last dot gives ".png".
        P = InStrRev(Grafikname, ".")
        Erw = Mid(Grafikname, P)
        ' ---------------------------------------------------------------
        ' Die Systemdateien feststellen und ggf. abfangen
        ' ---------------------------------------------------------------
        If Grafikname = LCase(Pp) & "scan.bmp" Or
        Grafikname = LCase(Pp) & "scan.jpeg" Or
        Grafikname = LCase(Pp) & "scan.jpg" Or
        Grafikname = LCase(Pp) & "scan.png" Or
        Grafikname = LCase(Pp) & "scan.tif" Then
            MsgBox("Dies ist eine Systemdatei und kann hier nicht gelesen werden." &
            vbCrLf & "Bitte an einen anderen Ort kopieren und das Lesen wiederholen!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Me.Focus()
        LblMoment.Text = MB
        LblMoment.Visible = True
        LblMoment.Show()
        LblMoment.Focus()
        ' Tells Escape in Form1_KeyUp to lead back to the list.
        GrafikLesen = True
        Snd(WTon)
        ' Overwrites scan.<extension> in Pp. Tesseract and convert.exe only ever touch this copy,
        ' never the chosen file.
        FileCopy(VollerDateiname, Pp & "scan" & Erw)
        ' A new page starts with no failed passes.
        Durchlauf = 0

        BackgroundWorker1.RunWorkerAsync(60000)
    End Sub
    Private Sub LstWahl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LstWahl.KeyPress
        ' siehe "speichern.click" zuerst !!!!!
        Select Case Asc(e.KeyChar)
            Case 13, 32
                ' Bei ENTER oder LEERTASTE
                If LstWahl.SelectedIndex = 0 Then
                    Anhängen()
                    LstWahl.Visible = False
                    Rtf.Text = ""
                    CmdSpeichern.Enabled = False
                    CmdStart.Focus()
                    Rtf.Visible = False
                    Durchlauf = 0
                End If
                ' Writes the text over the existing file.
                If LstWahl.SelectedIndex = 1 Then
                    LstWahl.Visible = False
                    Überschreiben()
                End If
                ' Returns to the text without saving.
                If LstWahl.SelectedIndex = 2 Then
                    LstWahl.Visible = False
                    Rtf.Visible = True
                    Rtf.Focus()
                End If
            Case Else : Exit Sub
        End Select
    End Sub
    Public Sub ShowMyImage(ByVal fileToDisplay As String,
                           ByVal xSize As Integer,
                           ByVal ySize As Integer)

        ' Sicherstellen, dass altes Bild nicht mehr im Speicher ist
        If MyImage IsNot Nothing Then
            MyImage.Dispose() 'sicherstellen, dass kein Speicherloch entsteht
        End If

        ' Das Bild laden 
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        MyImage = New Bitmap(fileToDisplay)
        PictureBox1.ClientSize = New Size(xSize, ySize)
        PictureBox1.Image = MyImage
    End Sub
    Private Sub Snd(ByVal GibWieder As String)
        ' ------------------------------------------
        ' Tondatei im Hintergrund abspielen
        ' ------------------------------------------
        If GibWieder.Contains(Backslash) = False Then GibWieder = Pp & GibWieder
        Try
            ' Background mode returns at once, so reading goes on while the sound plays.
            My.Computer.Audio.Play(GibWieder, AudioPlayMode.Background)
        Catch ex As Exception
            ' For example, a missing sound file plays nothing and shows no error.
            My.Computer.Audio.Stop()
        End Try
    End Sub
    Private Sub Tesseract(ByVal endung As String)
        ' ====================================================
        Dim FF As Integer
        Snd(Pp & WTon)
        ' Deleting the old result means a failed run cannot leave the text of an earlier page to
        ' be read again.
        If My.Computer.FileSystem.FileExists(Pp & "scan.txt") Then
            My.Computer.FileSystem.DeleteFile(Pp & "scan.txt")
        End If
        ' "-l deu" selects the German data in tessdata, and the base "scan" makes Tesseract write
        ' scan.txt. Each call waits up to 60 seconds. An extension outside these five starts
        ' nothing.
        Select Case endung
            Case ".bmp"
                FF = Shell("""tesseract.exe"" -l deu scan.bmp scan", AppWinStyle.Hide, True, 60000)
            Case ".jpeg"
                FF = Shell("""tesseract.exe"" -l deu scan.jpeg scan", AppWinStyle.Hide, True, 60000)
            Case ".jpg"
                FF = Shell("""tesseract.exe"" -l deu scan.jpg scan", AppWinStyle.Hide, True, 60000)
            Case ".png"
                FF = Shell("""tesseract.exe"" -l deu scan.png scan", AppWinStyle.Hide, True, 60000)
            Case ".tif"
                FF = Shell("""tesseract.exe"" -l deu scan.tif scan", AppWinStyle.Hide, True, 60000)
        End Select
    End Sub
    Private Sub TesseractPsm(ByVal endung As String)
        Dim FF As Integer
        Snd(Pp & WTon)
        If My.Computer.FileSystem.FileExists(Pp & "scan.txt") Then
            My.Computer.FileSystem.DeleteFile(Pp & "scan.txt")
        End If
        Select Case endung
            Case ".bmp"
                ' "-psm 1" asks Tesseract for automatic page segmentation with orientation and
                ' script detection. This variant runs when Drehaktion is 3.
                FF = Shell("""tesseract.exe"" -psm 1 -l deu scan.bmp scan", AppWinStyle.Hide, True, 60000)
            Case ".jpeg"
                FF = Shell("""tesseract.exe"" -psm 1 -l deu scan.jpeg scan", AppWinStyle.Hide, True, 60000)
            Case ".jpg"
                FF = Shell("""tesseract.exe"" -psm 1 -l deu scan.jpg scan", AppWinStyle.Hide, True, 60000)
            Case ".png"
                FF = Shell("""tesseract.exe"" -psm 1 -l deu scan.png scan", AppWinStyle.Hide, True, 60000)
            Case ".tif"
                FF = Shell("""tesseract.exe"" -psm 1 -l deu scan.tif scan", AppWinStyle.Hide, True, 60000)
        End Select
    End Sub
    Private Sub ZeigDateiListe(ByVal Ordner As String)
        Rtf.Visible = False
        ' The list is rebuilt for each folder.
        LstBox.Items.Clear()
        Dim Dateiname As String
        Dim File As String
        Dim p As Integer
        Dim Größenangabe As String
        For Each File In My.Computer.FileSystem.GetFiles(Ordner)
            Dim Dateigröße As Long
            Dateigröße = (My.Computer.FileSystem.GetFileInfo(File)).Length
            ' Example: 2,345,678 bytes gives Int(2.345678) = 2, shown as "2MB"; 45,300 bytes gives
            ' "45KB".
            If Dateigröße > 999999 Then
                Dateigröße = Int(Dateigröße / 1000000)
                Größenangabe = Dateigröße.ToString & "MB  "
            ElseIf Dateigröße > 999 Then
                Dateigröße = Int(Dateigröße / 1000)
                Größenangabe = Dateigröße.ToString & "KB  "
            Else
                Größenangabe = Dateigröße.ToString & "B  "
            End If

            ' Lowercased only for the extension test; the entry shows the name in its original
            ' case.
            Dateiname = LCase((My.Computer.FileSystem.GetFileInfo(File)).Name)
            p = InStrRev(Dateiname, ".")
            If p > 0 Then
                Dim Subext = Mid(Dateiname, p)
                If ErwKette.Contains(Subext) Then
                    '---- This is Where the ListBox is Made to Populate.
                    LstBox.Items.Add((My.Computer.FileSystem.GetFileInfo(File)).Name & TrennElement & Größenangabe &
                        CStr((My.Computer.FileSystem.GetFileInfo(File)).LastWriteTimeUtc))
                End If
            End If
        Next

        ' A folder without images shows a message and opens the folder dialog again.
        If LstBox.Items.Count = 0 Then
            MsgBox("Keine Grafikdateien vorhanden!", MsgBoxStyle.Exclamation)
            ZeigOrdner()
            Exit Sub
        End If

        ' Selects the first entry so that Enter can read a file at once.
        If LstBox.SelectedIndex = -1 Then
            LstBox.SelectedIndex = 0
        End If
        LstBox.Visible = True
        LstBox.Focus()
    End Sub
    Private Sub ZeigOrdner()
        ' Ordner mit Grafiken anzeigen
        LstBox.Visible = False
        Me.Focus()
        Dim Ergebnis As DialogResult
        With FolderBrowserDialog1
            ' Reset clears the dialog's earlier settings before they are set anew.
            .Reset()
            .ShowNewFolderButton = False
            .SelectedPath = Pfad
            ' Any result other than OK or Cancel does nothing.
            Ergebnis = .ShowDialog()
        End With
        ' Pfad takes the dialog's path whether the dialog was confirmed or cancelled.
        Pfad = FolderBrowserDialog1.SelectedPath
        Select Case Ergebnis
            Case DialogResult.OK
                ZeigDateiListe(Pfad)
                Exit Sub
            Case DialogResult.Cancel
                ' Stops the Escape that follows the cancelled dialog from stepping back any
                ' further.
                KommeVonOrdneransicht = True
                AlleCmdsEinschaltenaußerSpeichern()
                CmdStart.Focus()
                Durchlauf = 0
        End Select
    End Sub
    Private Sub Überschreiben()
        Dim Ausgabe As String = Rtf.Text             ' Inhalt der aktuellen Seite holen
        Ausgabe = Replace(Ausgabe, Chr(10), vbCrLf)    ' ÜBERRASCHEND!
        ' aber ohne Replace werden beim Ausdruck weitere Zeilen ab C(10) abgeschnitten
        Dim F As Integer = FreeFile()
        ' Output mode creates the file or empties an existing one before writing.
        FileOpen(F, Eingabe, OpenMode.Output)
        Print(F, Ausgabe)
        FileClose(F)
        Eingabe0 = Eingabe
        AlleCmdsEinschaltenaußerSpeichern()
        CmdStart.Focus()
        Durchlauf = 0
        ' The saved text is cleared so the next page starts empty.
        Rtf.Text = ""
        Rtf.Visible = False
    End Sub
    Private Sub LstEinstell_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LstEinstell.KeyPress
        ' Enter saves the settings just like CmdOk.
        If e.KeyChar = vbCr Then
            EinstellungenSpeichern()
            AlleCmdsEinschaltenaußerSpeichern()
            CmdStart.Focus()
            ChkAutoScan.Visible = False
            cmdAbbrechen.Visible = False
            CmdOk.Visible = False
            LstEinstell.Visible = False
        End If
    End Sub
    Public Function scanImage() As String
        Dim cdl As WIA.CommonDialog = New WIA.CommonDialog()
        Dim scan As WIA.ImageFile = Nothing

        Try
            ' Shows the scanner dialog for grayscale scanning with the quality preference. Any
            ' exception leaves scan as Nothing and shows the device message.
            scan = cdl.ShowAcquireImage(WIA.WiaDeviceType.ScannerDeviceType,
                                WIA.WiaImageIntent.GrayscaleIntent,
                                WIA.WiaImageBias.MaximizeQuality,
                               "{B96B3CB1-0728-11D3-9D7B-0000F81EF32E}",
                                False,
                                False,
                                False)
        Catch ex As Exception
            MsgBox("Ein Fehler ist aufgetreten! Überprüfen Sie ob das Gerät Eingeschaltet und angeschlossen ist." & Environment.NewLine & Environment.NewLine & ex.Message)
        End Try

        If (scan IsNot Nothing) Then
            ' A random name in the temporary folder. The same path is kept in strTempImagePath and
            ' returned.
            strTempImagePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
            scan.SaveFile(strTempImagePath)
        Else
            strTempImagePath = ""
            MsgBox("Es wurde kein Bild erfasst!", MsgBoxStyle.Information, "Information")
        End If

        Return strTempImagePath
    End Function
    Private Sub TimerWarten_Tick(sender As Object, e As EventArgs) Handles TimerWarten.Tick
        ' Switches itself off on its first tick, so it fires once per start.
        TimerWarten.Enabled = False
    End Sub
    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click
        ' Closes the settings without saving; the ini file and Drehaktion stay unchanged.
        ChkAutoScan.Visible = False
        cmdAbbrechen.Visible = False
        CmdOk.Visible = False
        LstEinstell.Visible = False
        AlleCmdsEinschaltenaußerSpeichern()
        CmdStart.Focus()
    End Sub
    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        EinstellungenSpeichern()
        ChkAutoScan.Visible = False
        cmdAbbrechen.Visible = False
        CmdOk.Visible = False
        LstEinstell.Visible = False
        AlleCmdsEinschaltenaußerSpeichern()
        CmdStart.Focus()
    End Sub
    Private Sub BackgroundWorker1_DoWork _
        (ByVal sender As System.Object,
         ByVal e As System.ComponentModel.DoWorkEventArgs) _
        Handles BackgroundWorker1.DoWork

        ' Runs on a worker thread. Its only work is the Tesseract call made through
        ' TimeConsumingOperation.
        Dim timeToSleep As Integer = CInt(e.Argument)

        ' Hier langsamen Prozess (Tesseract) starten!
        Dim CurrentWorker As BackgroundWorker = _
            CType(sender, System.ComponentModel.BackgroundWorker)
        ' The operation's return value is converted and stored as the cancel flag.
        e.Cancel = TimeConsumingOperation(CurrentWorker, timeToSleep)
        ' Wenn Cancel gesetzt ==>
        ' stoppe Background Worker
        If CurrentWorker.WorkerSupportsCancellation = True Then
            timeToSleep = 0
            e.Cancel = True
        End If

    End Sub
    ''' <summary>
    ''' Raised on the form's thread after DoWork ends, so Lesen may change controls. Lesen runs
    ''' whether or not the worker reported cancellation.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted _
        (ByVal sender As System.Object,
         ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles BackgroundWorker1.RunWorkerCompleted

        ' BackgroundWorker ist nun beendet!
        Lesen()
    End Sub
    Private Function TimeConsumingOperation _
        (ByVal bw As BackgroundWorker, ByVal sleepPeriod As Integer) As Integer
        ' While result is True, no Tesseract call is made for this pass.
        If result = True Then Exit Function ' Arbeitsauftrag abwürgen!
        blSuccess = True

        ' Arbeitsauftrag ===> Arbeit!
        If Drehaktion = 3 Then
            TesseractPsm(Erw)
        Else
            Tesseract(Erw)
        End If

        ' Zustandsmeldung "Beendet" zurückgeben:
        Return result
    End Function

End Class
