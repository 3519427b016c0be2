' Stand-in für die WIA-Scannerbibliothek (ein Gerät wird nicht nachgebaut): nur die Teile, die
' Form1.scanImage aufruft. Der "Scanner" liefert die Seite aus der Bilddatei, die die
' Umgebungsvariable SCANNER_IMAGE nennt, im Format, das FormatID verlangt. Ohne Seite scheitert
' er wie ein ausgeschalteter Scanner.
Public Enum WiaDeviceType
    ScannerDeviceType = 1
End Enum

Public Enum WiaImageIntent
    GrayscaleIntent = 2
End Enum

Public Enum WiaImageBias
    MaximizeQuality = 131072
End Enum

Public Class CommonDialog
    Public Function ShowAcquireImage(DeviceType As WiaDeviceType, Intent As WiaImageIntent, Bias As WiaImageBias,
                                     FormatID As String, AlwaysSelectDevice As Boolean, UseCommonUI As Boolean,
                                     CancelError As Boolean) As ImageFile
        Dim Seite As String = Environment.GetEnvironmentVariable("SCANNER_IMAGE")
        If String.IsNullOrEmpty(Seite) OrElse Not IO.File.Exists(Seite) Then
            Throw New InvalidOperationException("Kein Scanner bereit: SCANNER_IMAGE nennt keine Bilddatei.")
        End If
        ' Die GUIDs der WIA-Formate sind die von GDI+ (ImageFormat.Tiff und so fort).
        Dim Daten As New IO.MemoryStream()
        ' Die Kopie in 32 Bit, denn libgdiplus speichert Graustufen- und Palettenbilder nicht als TIFF.
        Using Datei As New Bitmap(Seite), Bild As New Bitmap(Datei)
            Bild.Save(Daten, New ImageFormat(New Guid(FormatID)))
        End Using
        Return New ImageFile(Daten.ToArray())
    End Function
End Class

Public Class ImageFile
    Private ReadOnly Daten As Byte()

    Friend Sub New(Daten As Byte())
        Me.Daten = Daten
    End Sub

    Public Sub SaveFile(Filename As String)
        IO.File.WriteAllBytes(Filename, Daten)
    End Sub
End Class
