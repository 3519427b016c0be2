' Hilfen der Tests: Form1 läuft auf einem eigenen Oberflächen-Thread, ein Zeitgeber
' beantwortet die modalen Dialoge, und die Seiten werden hier gezeichnet.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Hilfen
    ''' <summary>
    ''' The test assembly's folder acts as Form1's program folder (set through Pp), so the ini,
    ''' scan.* and Gespeicherte Texte are shared by all tests, which is why they must not run in
    ''' parallel.
    ''' </summary>
    Friend ReadOnly Programmordner As String = Path.GetDirectoryName(GetType(Hilfen).Assembly.Location)
    Friend Const Brieftext As String =
        "Sehr geehrte Frau Müller, das ist ein Brief an Sie." & vbLf &
        "Ich kann Ihnen jetzt mitteilen, dass der Antrag bei uns" & vbLf &
        "eingegangen ist und von uns immer noch bearbeitet wird." & vbLf &
        "Wir stellen Ihnen die Unterlagen gegen eine Gebühr zu." & vbLf &
        "Bitte rufen Sie uns unter der Telefonnummer oder per Fax an." & vbLf &
        "Mit freundlichen Grüßen von Ihrem Amt für Sachen."

    ' Was die Dialoge zeigten, und was sie der Reihe nach zur Antwort bekommen: ein Text für
    ' das Eingabefeld (dann OK) oder ein DialogResult. Ohne Antwort gilt OK.
    Friend Meldungen As New List(Of String)
    ''' <summary>
    ''' A dialog takes the answer at the head of the queue, in the order the dialogs appear.
    ''' </summary>
    Friend Antworten As New Queue(Of Object)
    ' Application.Exit und Close fragen die Formulare: der Test merkt sich den Grund und lehnt
    ' ab, damit sein Thread weiterläuft.
    Friend Beendet As CloseReason

    ''' <summary>
    ''' Each run first resets the shared lists, Beendet, the saved texts, the scan.* files and the
    ''' ini, so no state carries over from an earlier test; Ini, if given, is written before Form1
    ''' starts.
    ''' </summary>
    Friend Sub MitForm1(Test As Action(Of Form1), Optional Ini As String = Nothing)
        Meldungen.Clear()
        Antworten.Clear()
        Beendet = CloseReason.None
        Dim Ordner As String = Path.Combine(Programmordner, "Gespeicherte Texte")
        If Directory.Exists(Ordner) Then Directory.Delete(Ordner, True)
        ' File.Delete does not throw for a missing file, so the ini can be listed here whether or
        ' not it exists.
        For Each Datei In Directory.GetFiles(Programmordner, "scan.*").Concat({Path.Combine(Programmordner, "Easyscanandread.ini")})
            File.Delete(Datei)
        Next
        If Ini IsNot Nothing Then File.WriteAllText(Path.Combine(Programmordner, "Easyscanandread.ini"), Ini)
        Dim Fehler As Exception = Nothing
        Dim Fertig As New Threading.ManualResetEventSlim()
        ' The work is queued to the single UI thread while the calling thread blocks on Fertig.
        Aufträge.Add(
            Sub()
                Try
                    ' Tick of a WinForms timer also fires inside the message loop of a modal
                    ' dialog, which is how DialogeBeantworten can close dialogs that block the
                    ' test.
                    Using Uhr As New Timer With {.Interval = 100}, F As New Form1()
                        AddHandler Uhr.Tick, AddressOf DialogeBeantworten
                        Uhr.Start()
                        AddHandler F.FormClosing, Sub(s, e)
                                                      Beendet = e.CloseReason
                                                      e.Cancel = True
                                                  End Sub
                        ' Pp is set before Show, so what Form1 does when it appears (the ini of
                        ' the start test) already uses the test folder.
                        Setze(F, "Pp", Programmordner)
                        F.Show()
                        Test(F)
                    End Using
                Catch ex As Exception
                    Fehler = ex
                Finally
                    Fertig.Set()
                End Try
            End Sub)
        Fertig.Wait()
        ' ExceptionDispatchInfo rethrows on the test thread with the original stack, so a failed
        ' Assert inside Test is reported as such.
        If Fehler IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Fehler).Throw()
    End Sub

    ' Mono's WindowsFormsSynchronizationContext stellt alles dem Thread zu, der es zuerst
    ' anlegte: darum laufen alle Tests auf einem einzigen Oberflächen-Thread.
    Private ReadOnly Aufträge As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' The field initializer starts the thread the first time the module is used; every later
    ''' MitForm1 reuses it.
    ''' </summary>
    Private ReadOnly Oberfläche As Threading.Thread = StarteOberfläche()

    Private Function StarteOberfläche() As Threading.Thread
        Dim Faden As New Threading.Thread(
            Sub()
                Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                ' GetConsumingEnumerable waits while the queue is empty and is never completed; as
                ' a background thread it ends with the process.
                For Each Auftrag In Aufträge.GetConsumingEnumerable()
                    Auftrag()
                Next
            End Sub) With {.IsBackground = True}
        ' WinForms dialogs need an STA thread, and the apartment state can only be set before
        ' Start.
        Faden.SetApartmentState(Threading.ApartmentState.STA)
        Faden.Start()
        Return Faden
    End Function

    Private Sub DialogeBeantworten(sender As Object, e As EventArgs)
        ' ToList takes a snapshot, because setting DialogResult closes the dialog and changes
        ' OpenForms while it is being enumerated.
        For Each Dialog In Application.OpenForms.OfType(Of Form)().Where(Function(D) D.Modal AndAlso D.Visible).ToList()
            ' Besides the title, every private string field of the dialog is recorded, so message
            ' texts can be matched against the Meldungen list.
            Meldungen.Add(Dialog.Text & " " & String.Join(" ", Dialog.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).
                Where(Function(Feld) Feld.FieldType Is GetType(String)).Select(Function(Feld) Feld.GetValue(Dialog))))
            Dim Antwort As Object = If(Antworten.Count > 0, Antworten.Dequeue(), DialogResult.OK)
            If TypeOf Antwort Is String Then
                ' A string answer needs a dialog with a TextBox; First throws on any other dialog.
                Dialog.Controls.OfType(Of TextBox)().First().Text = Antwort
                Antwort = DialogResult.OK
            End If
            Dialog.DialogResult = Antwort
        Next
    End Sub

    ' Lässt die Nachrichtenschleife laufen, bis die Bedingung gilt (Tesseract braucht einige Sekunden).
    Friend Sub Warten(Bedingung As Func(Of Boolean))
        Dim Ende As Date = Now.AddSeconds(120)
        Do Until Bedingung()
            If Now > Ende Then Throw New TimeoutException("Meldungen: " & String.Join(" | ", Meldungen))
            ' DoEvents keeps messages flowing on this thread, so BackgroundWorker completion and
            ' dialogs can run while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Friend Function Lies(F As Form1, Name As String) As Object
        ' GetField returns Nothing for an unknown name, so renaming a field in Form1 makes Lies
        ' and Setze throw here.
        Return GetType(Form1).GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F)
    End Function

    Friend Sub Setze(F As Form1, Name As String, Wert As Object)
        GetType(Form1).GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(F, Wert)
    End Sub

    Friend Sub Rufe(F As Form1, Name As String, ParamArray Werte() As Object)
        GetType(Form1).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, Werte)
    End Sub

    Friend Sub Taste(F As Form1, Handler As String, Zeichen As Char)
        Rufe(F, Handler, Nothing, New KeyPressEventArgs(Zeichen))
    End Sub

    Friend Sub Lesen(F As Form1, Text As String)
        ' Form1.Lesen is expected to take its text from scan.txt in the program folder.
        File.WriteAllText(Path.Combine(Programmordner, "scan.txt"), Text)
        Rufe(F, "Lesen")
    End Sub

    Friend Sub Escape(F As Form1)
        ' The form itself is passed as sender, as for a real key event.
        Rufe(F, "Form1_KeyUp", F, New KeyEventArgs(Keys.Escape))
    End Sub

    ' Zeichnet den Brief als PNG-Seite, auf Wunsch gedreht, und gibt den Pfad zurück.
    Friend Function Seite(Ordner As String, Name As String, Optional Drehung As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As String
        Dim Datei As String = Path.Combine(Ordner, Name)
        Using Bild As New Bitmap(1600, 900), G As Graphics = Graphics.FromImage(Bild), Schrift As New Font("DejaVu Sans", 26)
            G.Clear(Color.White)
            G.DrawString(Brieftext, Schrift, Brushes.Black, 60, 60)
            ' The rotation is applied after drawing, so Rotate180FlipNone yields an upside-down
            ' page.
            Bild.RotateFlip(Drehung)
            Bild.Save(Datei, Imaging.ImageFormat.Png)
        End Using
        Return Datei
    End Function

    ' Ein neuer, leerer Ordner im Temp-Verzeichnis.
    Friend Function NeuerOrdner(Name As String) As String
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), "EasyScanAndRead.Tests", Name)
        ' Deleting first guarantees an empty folder even after earlier runs.
        If Directory.Exists(Ordner) Then Directory.Delete(Ordner, True)
        Directory.CreateDirectory(Ordner)
        Return Ordner
    End Function
End Module
