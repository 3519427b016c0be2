' Ein Test je Aufgabe des Programms, durch Form1 so, wie das Programm es zusammenfügt.
Public Class Aufgaben
    <Fact>
    Public Sub Start_legt_Ini_an_und_wählt_die_Einstellung_vor()
        MitForm1(
            Sub(F)
                Assert.Equal("11", File.ReadAllText(Path.Combine(Programmordner, "Easyscanandread.ini")))
                Assert.True(Directory.Exists(Path.Combine(Programmordner, "Gespeicherte Texte")))
                Assert.Equal(1, F.LstEinstell.SelectedIndex)
                Assert.StartsWith("Willkommen bei EasyScan", F.LblHallo.Text)
            End Sub)
    End Sub
End Class
