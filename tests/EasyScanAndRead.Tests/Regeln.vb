' Die Regeln, Zweige und Fehlerwege, auf denen die Aufgaben ruhen.
Public Class Regeln
    <Fact>
    Public Sub Lesen_dreht_eine_kopfstehende_PNG_Seite_und_Einstellung_3_erkennt_die_Lage()
        Dim Ordner As String = NeuerOrdner("Kopf")
        Seite(Ordner, "kopf.png", RotateFlipType.Rotate180FlipNone)
        For Each Ini In {"01", "03"}
            MitForm1(
                Sub(F)
                    Setze(F, "Pfad", Ordner)
                    Rufe(F, "ZeigDateiListe", Ordner)
                    Taste(F, "LstBox_KeyPress", ChrW(13))
                    Warten(Function() F.Rtf.Visible OrElse Meldungen.Count > 0)
                    Assert.Contains("Antrag bei uns", F.Rtf.Text)
                End Sub, Ini)
        Next
    End Sub
End Class
