''' <summary>
''' One test a job of the window (../shared/JOBS.md), each on an archive of its own.
''' </summary>
Public Class Lavori
    Private ReadOnly Cartella As String = NuovaCartella()

    Private Function Righe(ByVal Finestra As Configura) As DataTable
        Return CType(Campo(Finestra, "GestioneOrariConfigurazione"), Configurazioni.OrariConfigurazione).dtArchivio
    End Function

    <Fact>
    Public Sub Avvio_MostraLaFinestraInInglese()
        Dim Sfondo As String = IO.Path.Combine(Cartella, "sfondo.png")
        Call New Bitmap(4, 4).Save(Sfondo)
        Dim Finestra As Configura = Avvia(Cartella, "ENGLISH", Sfondo:=Sfondo)

        Assert.True(Finestra.Visible)
        Assert.Matches("^Working Hours Configuration \(Version [\d.]+\)$", Finestra.Text)
        Assert.NotNull(Finestra.BackgroundImage)
        Dim Barra As ToolBar = Campo(Finestra, "tlbStandard")
        Assert.Equal(10, Barra.Buttons.Cast(Of ToolBarButton).Count(Function(b) b.ToolTipText <> ""))
        Assert.Equal("Save (F3)", CType(Campo(Finestra, "tlbBtnSalva"), ToolBarButton).ToolTipText)
        Assert.Equal("Cancel", CType(Campo(Finestra, "btnAnnulla"), Button).Text)
        ' Every text is there, and no two controls of the form or of a panel overlap.
        For Each Contenitore As Control In {Finestra, Campo(Finestra, "panelCalcolo"), Campo(Finestra, "panelAltro")}
            Dim Visibili As Control() = Contenitore.Controls.Cast(Of Control).Where(Function(c) c.Visible).ToArray
            For Each Oggetto In Visibili
                If TypeOf Oggetto Is Label OrElse TypeOf Oggetto Is Button OrElse TypeOf Oggetto Is RadioButton Then Assert.NotEqual("", Oggetto.Text)
                Assert.DoesNotContain(Visibili, Function(Altro) Altro IsNot Oggetto AndAlso Altro.Bounds.IntersectsWith(Oggetto.Bounds))
            Next
        Next
    End Sub
End Class
