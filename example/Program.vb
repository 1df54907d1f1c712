' The start example. It does the host's part and no more: it opens a document in the host
' stand-in, creates the panel with the stand-in's application object and shows it in a window.
Module Program

    <STAThread>
    Sub Main()
        Dim paint As New Corel.Interop.PHOTOPAINT.Application()
        ' initUILang appends Components\PrepAndStretch\StringData.xml, which the build copies here.
        paint.LanguagePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c)
        paint.ActiveDocument = New Corel.Interop.PHOTOPAINT.Document(3000, 2000, 300) With {.FileName = "photo.jpg"}
        paint.ActiveDocument.Rulers.HUnits = Corel.Interop.PHOTOPAINT.cdrUnit.cdrInch

        Dim window As New System.Windows.Window With {
            .Title = "Stretch",
            .SizeToContent = System.Windows.SizeToContent.WidthAndHeight,
            .Content = New Stretch.DockerPP(paint)
        }
        Call New System.Windows.Application().Run(window)
    End Sub

End Module
