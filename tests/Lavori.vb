''' <summary>
''' One test a job of the window (../shared/JOBS.md), each on an archive of its own.
''' </summary>
Public Class Lavori
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets an empty folder of its own.
    ''' </summary>
    Private ReadOnly Cartella As String = NuovaCartella()

    ''' <summary>
    ''' The window's in-memory table, reached through a private field, so tests can read and change
    ''' rows directly.
    ''' </summary>
    Private Function Righe(ByVal Finestra As Configura) As DataTable
        Return CType(Campo(Finestra, "GestioneOrariConfigurazione"), Configurazioni.OrariConfigurazione).dtArchivio
    End Function

    <Fact>
    Public Sub Avvio_MostraLaFinestraInInglese()
        Dim Sfondo As String = IO.Path.Combine(Cartella, "sfondo.png")
        ' A tiny real image, so the background option points at a file that exists.
        Call New Bitmap(4, 4).Save(Sfondo)
        Dim Finestra As Configura = Avvia(Cartella, "ENGLISH", Sfondo:=Sfondo)

        Assert.True(Finestra.Visible)
        ' The English title followed by the assembly version in parentheses.
        Assert.Matches("^Working Hours Configuration \(Version [\d.]+\)$", Finestra.Text)
        Assert.NotNull(Finestra.BackgroundImage)
        Dim Barra As ToolBar = Campo(Finestra, "tlbStandard")
        Assert.Equal(10, Barra.Buttons.Cast(Of ToolBarButton).Count(Function(b) b.ToolTipText <> ""))
        Assert.Equal("Save (F3)", CType(Campo(Finestra, "tlbBtnSalva"), ToolBarButton).ToolTipText)
        Assert.Equal("Cancel", CType(Campo(Finestra, "btnAnnulla"), Button).Text)
        ' Every text is there, and no two controls of the form or of a panel overlap.
        For Each Contenitore As Control In {Finestra, Campo(Finestra, "panelCalcolo"), Campo(Finestra, "panelAltro")}
            ' Hidden controls are left out. Bounds are relative to their container, so only
            ' siblings are compared.
            Dim Visibili As Control() = Contenitore.Controls.Cast(Of Control).Where(Function(c) c.Visible).ToArray
            For Each Oggetto In Visibili
                If TypeOf Oggetto Is Label OrElse TypeOf Oggetto Is Button OrElse TypeOf Oggetto Is RadioButton Then Assert.NotEqual("", Oggetto.Text)
                Assert.DoesNotContain(Visibili, Function(Altro) Altro IsNot Oggetto AndAlso Altro.Bounds.IntersectsWith(Oggetto.Bounds))
            Next
        Next
    End Sub

    <Fact>
    Public Sub RicercaDaMenu_MostraLaSceltaOChiude()
        ' On an empty archive, the window opened with the menu switch still shows.
        Assert.True(Avvia(Cartella, DaMenu:=True).Visible)
        Dim Finestra As Configura = Avvia(Cartella)
        Salva(Finestra, "Alfa", "Beta")
        Finestra.Close()

        ' The filter bet matches only Beta. The single dialog is the search itself, and the window
        ' opens on its choice.
        Rispondi(Scegli("bet"))
        Finestra = Avvia(Cartella, DaMenu:=True)
        Assert.Single(Dialoghi)
        Assert.True(Finestra.Visible)
        Assert.Equal("Beta", Descrizione(Finestra).Text)
        ' Cancelling the search opened from the menu disposes the window.
        Rispondi(Annulla)
        Assert.True(Avvia(Cartella, DaMenu:=True).IsDisposed)
    End Sub

    <Fact>
    Public Sub Nuovo_ChiedeSoloDopoUnaModifica()
        Dim Finestra As Configura = Avvia(Cartella)
        Salva(Finestra, "Alfa")
        Digita(Finestra, "Alfa bis")
        ' An empty queue answers No, so the edit stays. With Yes the form is emptied, and the
        ' third F2 on an untouched form asks nothing, leaving only the dialog logged since
        ' Rispondi(Si).
        Rispondi()
        Tasto(Finestra, Keys.F2)
        Assert.Equal("Alfa bis", Descrizione(Finestra).Text)
        Rispondi(Si)
        Tasto(Finestra, Keys.F2)
        Assert.Equal("", Descrizione(Finestra).Text)
        Tasto(Finestra, Keys.F2)
        Assert.Single(Dialoghi)
    End Sub

    <Fact>
    Public Sub Salva_ScriveLArchivioERifiutaLaDescrizioneVuota()
        Dim Finestra As Configura = Avvia(Cartella)
        Salva(Finestra, "Alfa")
        ' The first free code on an empty archive is 1.
        Assert.Equal("1", CType(Campo(Finestra, "txtCodice"), TextBox).Text)
        Tasto(Finestra, Keys.F2)
        Descrizione(Finestra).Text = "Beta"
        CType(Campo(Finestra, "optCalcolaGiorni"), RadioButton).Checked = True
        CType(Campo(Finestra, "chkHasResiduo"), CheckBox).Checked = True
        CType(Campo(Finestra, "txtColore"), Label).BackColor = Color.Red
        Tasto(Finestra, Keys.F3)
        ' Salva presses F2, types a space and then F3. The space alone counts as empty, so the
        ' required-field warning is the only dialog.
        Rispondi()
        Salva(Finestra, " ")
        Assert.Equal({"Attenzione: Campo obbligatorio non compilato"}, Dialoghi)
        ' Last is Beta. Saving the edit keeps code 2, so Previous lands on Alfa.
        Pulsante(Finestra, "tlbBtnUltimo")
        Descrizione(Finestra).Text = "Beta bis"
        Tasto(Finestra, Keys.F3)
        Pulsante(Finestra, "tlbBtnPrecedente")
        Assert.Equal("Alfa", Descrizione(Finestra).Text)

        ' A new window reads the file that SaveTable wrote; two rows show that the rejected save
        ' left nothing in it.
        Finestra = Avvia(Cartella)
        Pulsante(Finestra, "tlbBtnUltimo")
        Assert.Equal(2, Righe(Finestra).Rows.Count)
        Assert.Equal("Beta bis", Descrizione(Finestra).Text)
        Assert.Equal("2", CType(Campo(Finestra, "txtCodice"), TextBox).Text)
        Assert.True(CType(Campo(Finestra, "optCalcolaGiorni"), RadioButton).Checked)
        Assert.True(CType(Campo(Finestra, "chkHasResiduo"), CheckBox).Checked)
        ' ToArgb is used because a color read back is not the named Color.Red, and Color equality
        ' also compares names.
        Assert.Equal(Color.Red.ToArgb, CType(Campo(Finestra, "txtColore"), Label).BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub Abbandona_SvuotaIlNuovoERiportaIlSalvato()
        Dim Finestra As Configura = Avvia(Cartella)
        ' F4 on a record never saved empties the form.
        Descrizione(Finestra).Text = "Bozza"
        Tasto(Finestra, Keys.F4)
        Assert.Equal("", Descrizione(Finestra).Text)
        Salva(Finestra, "Alfa")
        ' F4 on a saved record restores its stored values, the calculation option included.
        Descrizione(Finestra).Text = "Zeta"
        CType(Campo(Finestra, "optCalcolaGiorni"), RadioButton).Checked = True
        Tasto(Finestra, Keys.F4)
        Assert.Equal("Alfa", Descrizione(Finestra).Text)
        Assert.True(CType(Campo(Finestra, "optCalcolaOreMinuti"), RadioButton).Checked)
    End Sub

    <Fact>
    Public Sub Elimina_ChiedeELiberaIlCodice()
        Dim Finestra As Configura = Avvia(Cartella)
        Salva(Finestra, "Alfa", "Beta", "Gamma")
        ' After three saves the form shows Gamma; Previous moves to Beta.
        Pulsante(Finestra, "tlbBtnPrecedente")
        Rispondi()
        Tasto(Finestra, Keys.F5)
        Assert.Equal({"Attenzione: Eliminare" & Environment.NewLine & "Beta ?"}, Dialoghi)
        ' Yes deletes Beta and frees code 2, the lowest free code, which Delta then takes.
        Rispondi(Si)
        Tasto(Finestra, Keys.F5)
        Assert.Equal("", Descrizione(Finestra).Text)
        Salva(Finestra, "Delta")
        Assert.Equal("2", CType(Campo(Finestra, "txtCodice"), TextBox).Text)

        ' Code 0 on the first row: the window refuses to delete that record, and the table keeps
        ' three rows.
        Righe(Finestra).Rows(0)("Codice") = 0
        Pulsante(Finestra, "tlbBtnPrimo")
        Rispondi()
        Tasto(Finestra, Keys.F5)
        Assert.Equal({"Attenzione: Questo orario non può essere eliminato."}, Dialoghi)
        Assert.Equal(3, Righe(Finestra).Rows.Count)
        ' The file keeps insertion order, not code order, so Delta, code 2, comes last.
        Assert.Equal({"Alfa", "Gamma", "Delta"}, Righe(Avvia(Cartella)).Rows.Cast(Of DataRow).Select(Function(Riga) CStr(Riga("Descrizione"))))
    End Sub

    <Fact>
    Public Sub Scorri_InOrdineDiCodiceFermandosiAgliEstremi()
        Dim Finestra As Configura = Avvia(Cartella)
        Salva(Finestra, "Alfa", "Beta", "Gamma")
        ' Alfa moves to code 4, so code order becomes Beta 2, Gamma 3, Alfa 4.
        Righe(Finestra).Rows(0)("Codice") = 4
        Dim Visti As New List(Of String)
        For Each Nome In {"tlbBtnPrimo", "tlbBtnPrecedente", "tlbBtnSuccessivo", "tlbBtnUltimo", "tlbBtnSuccessivo", "tlbBtnPrecedente"}
            Pulsante(Finestra, Nome)
            Visti.Add(Descrizione(Finestra).Text)
        Next
        ' First gives Beta, and Previous stays there. Next gives Gamma, Last gives Alfa, and Next
        ' stays on Alfa. Previous returns to Gamma.
        Assert.Equal({"Beta", "Beta", "Gamma", "Alfa", "Alfa", "Gamma"}, Visti)
        Digita(Finestra, "Gamma bis")
        Rispondi()
        ' With No the move is dropped and the edit stays.
        Pulsante(Finestra, "tlbBtnPrimo")
        Assert.Equal("Gamma bis", Descrizione(Finestra).Text)
        Assert.Single(Dialoghi)
    End Sub

    <Fact>
    Public Sub Trova_RestringeSceglieEChiude()
        Dim Finestra As Configura = Avvia(Cartella)
        ' The apostrophe in D'Artagnan checks that the filter escapes quotes.
        Salva(Finestra, "Alfa", "D'Artagnan", "Beta")
        Digita(Finestra, "Beta bis")
        Rispondi()
        Tasto(Finestra, Keys.F6)
        Assert.Equal("Beta bis", Descrizione(Finestra).Text)
        ' Yes answers the unsaved-change question; the search then lists one row for d'a.
        Rispondi(Si, Scegli("d'a"))
        Pulsante(Finestra, "tlbBtnTrova")
        Assert.Equal(1, Elencati)
        Assert.Equal("D'Artagnan", Descrizione(Finestra).Text)
        Pulsante(Finestra, "tlbBtnSuccessivo")
        Assert.Equal("Beta", Descrizione(Finestra).Text)
        ' An empty filter lists all three records, and the first in code order, Alfa, is chosen.
        Rispondi(Scegli(""))
        Tasto(Finestra, Keys.F6)
        Assert.Equal(3, Elencati)
        Assert.Equal("Alfa", Descrizione(Finestra).Text)
        ' Cancelling a search opened by F6 disposes the window as well.
        Rispondi(Annulla)
        Tasto(Finestra, Keys.F6)
        Assert.True(Finestra.IsDisposed)
    End Sub

    <Fact>
    Public Sub Calcolo_InGiorniNascondeIlPredefinito()
        Dim Finestra As Configura = Avvia(Cartella)
        Dim Predefinito As CheckBox = Campo(Finestra, "chkDefault")
        ' Calculating in days hides chkDefault; hours and minutes show it again.
        CType(Campo(Finestra, "optCalcolaGiorni"), RadioButton).Checked = True
        Assert.False(Predefinito.Visible)
        CType(Campo(Finestra, "optCalcolaOreMinuti"), RadioButton).Checked = True
        Assert.True(Predefinito.Visible)
    End Sub

    <Fact>
    Public Sub Colori_CambianoLAnteprimaSalvoAnnullare()
        Dim Finestra As Configura = Avvia(Cartella)
        Dim Anteprima As Label = Campo(Finestra, "txtColore")
        Dim Testo As Color = Anteprima.ForeColor
        ' Colore sets the color on the ColorDialog behind the dialog form and answers OK.
        Rispondi(Colore(Color.Navy))
        CType(Campo(Finestra, "btnColoreSfondo"), Button).PerformClick()
        Assert.Equal(Color.Navy.ToArgb, Anteprima.BackColor.ToArgb)
        ' A cancelled dialog leaves the text color as it was, and only this dialog is logged after
        ' Rispondi.
        Rispondi(Sub(Dialogo) Dialogo.DialogResult = DialogResult.Cancel)
        CType(Campo(Finestra, "btnColoreTesto"), Button).PerformClick()
        Assert.Equal(Testo, Anteprima.ForeColor)
        Assert.Single(Dialoghi)
    End Sub

    <Fact>
    Public Sub Guida_SiApreDaTastoEPulsanteInEntrambeLeLingue()
        Dim Finestra As Configura = Avvia(Cartella)
        ' Help in both languages raises no message box, and the window stays open.
        Rispondi()
        Tasto(Finestra, Keys.F1)
        Finestra.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ENGLISH"
        Pulsante(Finestra, "tlbBtnHelp")
        Assert.Empty(Dialoghi)
        Assert.True(Finestra.Visible)
    End Sub

    <Fact>
    Public Sub Chiudi_ChiedeSoloDopoUnaModifica()
        Dim Finestra As Configura = Avvia(Cartella)
        Dim Annulla As Button = Campo(Finestra, "btnAnnulla")
        Digita(Finestra, "Alfa")
        ' No keeps the window and the typed text. Yes closes it, and an untouched window closes
        ' without asking.
        Rispondi()
        Annulla.PerformClick()
        Assert.Equal("Alfa", Descrizione(Finestra).Text)
        Rispondi(Si)
        Annulla.PerformClick()
        Assert.True(Finestra.IsDisposed)
        Finestra = Avvia(Cartella)
        Finestra.Close()
        Assert.True(Finestra.IsDisposed)
        Assert.Single(Dialoghi)
    End Sub

    <Fact>
    Public Sub Tasti_InvioAvanzaESoloUnaVeraModificaConta()
        Dim Finestra As Configura = Avvia(Cartella)
        Salva(Finestra, "Alfa")
        Evento(Finestra, "OnKeyPress", New KeyPressEventArgs(ChrW(Keys.Return)))
        ' The key sent in place of Enter is handled by a running message loop, for 0.2 s here.
        Dim Ciclo As New ApplicationContext
        ' Ends the loop after 200 ms, once the queued key has been handled.
        Dim Fine As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler Fine.Tick, Sub() Ciclo.ExitThread()
        Application.Run(Ciclo)
        ' Focus has moved on from the description to a radio button.
        Assert.IsType(Of Configurazioni.MyRadioButton)(Finestra.ActiveControl)

        ' The test expects " alfa" against the saved "Alfa" to count as no change, so F2 asks
        ' nothing and empties the form. On that empty form "Alfa" is a change, and F2 asks.
        Digita(Finestra, " alfa")
        Rispondi()
        Tasto(Finestra, Keys.F2)
        Assert.Empty(Dialoghi)
        Digita(Finestra, "Alfa")
        Tasto(Finestra, Keys.F2)
        Assert.Single(Dialoghi)
    End Sub
End Class
