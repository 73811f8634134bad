''' <summary>
''' Runs a settings window for working-hour types, each with a description, a calculation mode,
''' default and residual flags, and a pair of preview colours. Load builds every control in code,
''' lays it out with ConfiguraOggetti, and binds a hidden combo to the archive so that the combo's
''' selected index acts as the browsing cursor. FunzioniToolbar is the single entry point for new,
''' save, discard, delete, browse and search, whether reached from the toolbar or from function
''' keys, and it works on the shared RowOrario. The bModifica dirty flag gates the "discard
''' changes?" prompts before any action that would replace the displayed record.
''' ConfigurazioniSoftware and RicercaDaMenu must be assigned before the form loads, because Load
''' reads both.
''' </summary>
Public Class Configura

#Region "Campi pseudo Costanti"
    ''' <summary>
    ''' Controls created here are positioned by the PosizioneRiga and PosizioneColonna grid values
    ''' that Load assigns, not by the designer.
    ''' </summary>
    Private ReadOnly txtDescrizione As New Configurazioni.MyTextBox(1)
        ''' <summary>
        ''' Hidden and bound to Codice; an empty value means the form holds a record that has not
        ''' been saved yet, and SALVA, ABBANDONA and ELIMINA all branch on that.
        ''' </summary>
        Private ReadOnly txtCodice As New Configurazioni.MyNumericBox

    Private ReadOnly lblDefault As New Configurazioni.MyLabel(1)
    Private ReadOnly chkDefault As New Configurazioni.MyCheckBox
    Private ReadOnly lblHasResiduo As New Configurazioni.MyLabel(1)
    Private ReadOnly chkHasResiduo As New Configurazioni.MyCheckBox

    Private ReadOnly lblColore As New Configurazioni.MyLabel(1)
    Private ReadOnly lblDescrizione As New Configurazioni.MyLabel(1)

    ''' <summary>
    ''' A label used as the colour preview: its BackColor and ForeColor are what SALVA writes to the
    ''' row, and VisualizzaDati sets them from the row.
    ''' </summary>
    Private ReadOnly txtColore As New Configurazioni.MyLabel(1)
    Private WithEvents btnColoreSfondo As New Configurazioni.MyButton(1)
    Private WithEvents btnColoreTesto As New Configurazioni.MyButton(1)

    Private WithEvents tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbSep1 As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSalva As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnElimina As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnTrova As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrimo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrecedente As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSuccessivo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnUltimo As New Configurazioni.MyToolBarButton

    Private ReadOnly panelCalcolo As New Configurazioni.MyPanel

    Private WithEvents optCalcolaGiorni As New Configurazioni.MyRadioButton
    Private WithEvents optCalcolaOreMinuti As New Configurazioni.MyRadioButton
    Private ReadOnly panelAltro As New Configurazioni.MyPanel
    Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)

#End Region

#Region "Campi Classe"
    ''' <summary>
    ''' Backing field for ConfigurazioniSoftware; almost every method uses it, so it must be set
    ''' before Load runs.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' Holds dtArchivio, the in-memory table of all records, and writes it out through SaveTable.
    ''' </summary>
    Private ReadOnly GestioneOrariConfigurazione As New Configurazioni.OrariConfigurazione
    ''' <summary>
    ''' The row currently shown; it is set by browsing, by search and by saving a new record, and it
    ''' is what ELIMINA removes and ABBANDONA reloads from.
    ''' </summary>
    Private RowOrario As DataRow

    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

    ''' <summary>
    ''' Never shown; it is bound to the archive by Codice, and its SelectedIndex is the position
    ''' used by PRIMO, PRECEDENTE, SUCCESSIVO and ULTIMO.
    ''' </summary>
    Private cmbOrariMuovi As New System.Windows.Forms.ComboBox
    Private _RicercaDaMenu As Boolean = False

    ''' <summary>
    ''' True once the archive file exists at load or after the first save; SALVA uses it to decide
    ''' whether to build a fresh table, and RicercaOrario opens only when it is set.
    ''' </summary>
    Private bEsisteArchivio As Boolean = False
    ''' <summary>
    ''' Dirty flag: it is set by typing, by changing the calculation mode or by choosing a colour, and
    ''' cleared after every load, save, discard or delete.
    ''' </summary>
    Private bModifica As Boolean

#End Region

#Region "Inizializzazioni"
    Public Sub New()

        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    ''' <summary>
    ''' The form is kept hidden while controls are built, so a search started from the menu can
    ''' decide whether the window appears at all.
    ''' </summary>
    Private Sub Orari_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Visible = False

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(73) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        GestioneOrariConfigurazione.ConfigurazioniSoftware = Me.ConfigurazioniSoftware


        ' The order of the Add calls is the left-to-right order of the buttons on the toolbar.
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnNuovo)
            .Buttons.Add(tlbBtnSalva)
            .Buttons.Add(tlbBtnAbbandona)
            .Buttons.Add(tlbBtnElimina)
            .Buttons.Add(tlbSep1)
            .Buttons.Add(tlbBtnPrimo)
            .Buttons.Add(tlbBtnPrecedente)
            .Buttons.Add(tlbBtnSuccessivo)
            .Buttons.Add(tlbBtnUltimo)
            .Buttons.Add(tlbBtnTrova)
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With

        ' Each Tag is the string that tlbStandard_ButtonClick matches to choose the
        ' FunzioniToolbar case, so a Tag and its Case label must stay identical.
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 3
            .Tag = "HELP"
        End With
        With tlbBtnNuovo
            .ImageKey = "NUOVO"
            .IndiceDescrizione = 39
            .Tag = "NUOVO"
        End With
        With tlbBtnSalva
            .ImageKey = "SALVA"
            .IndiceDescrizione = 40
            .Tag = "SALVA"
        End With
        With tlbBtnAbbandona
            .ImageKey = "ABBANDONA"
            .IndiceDescrizione = 41
            .Tag = "ABBANDONA"
        End With
        With tlbBtnElimina
            .ImageKey = "ELIMINA"
            .IndiceDescrizione = 42
            .Tag = "ELIMINA"
        End With
        tlbSep1.Style = Windows.Forms.ToolBarButtonStyle.Separator
        With tlbBtnPrimo
            .ImageKey = "PRIMO"
            .IndiceDescrizione = 43
            .Tag = "PRIMO"
        End With
        With tlbBtnPrecedente
            .ImageKey = "PRECEDENTE"
            .IndiceDescrizione = 44
            .Tag = "PRECEDENTE"
        End With
        With tlbBtnSuccessivo
            .ImageKey = "SUCCESSIVO"
            .IndiceDescrizione = 45
            .Tag = "SUCCESSIVO"
        End With
        With tlbBtnUltimo
            .ImageKey = "ULTIMO"
            .IndiceDescrizione = 46
            .Tag = "ULTIMO"
        End With
        With tlbBtnTrova
            .ImageKey = "TROVA"
            .IndiceDescrizione = 47
            .Tag = "TROVA"
        End With
        Me.Controls.Add(tlbStandard)

        With txtCodice
            .DataField = "Codice"
            .Visible = False
        End With
        Me.Controls.Add(txtCodice)


        With lblDescrizione
            .IndiceDescrizione = 74
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblDescrizione)
        With txtDescrizione
            .PosizioneRiga = lblDescrizione.PosizioneRiga
            .PosizioneColonna = lblDescrizione.PosizioneColonna + 1
            .DataField = "Descrizione"
            .Definisci_MaxLenght(200)
        End With
        Me.Controls.Add(txtDescrizione)

        ' The panels take the rows after the description, and their contents restart at row 1
        ' within each panel.
        panelCalcolo.PosizioneRiga = lblDescrizione.PosizioneRiga + 1
        Me.Controls.Add(panelCalcolo)

        With optCalcolaOreMinuti
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 722
            ' Hours and minutes is the starting mode, so the default flag begins visible.
            .Checked = True
        End With
        panelCalcolo.Controls.Add(optCalcolaOreMinuti)

        With lblDefault
            .IndiceDescrizione = 752
            .PosizioneRiga = optCalcolaOreMinuti.PosizioneRiga
            .PosizioneColonna = optCalcolaOreMinuti.PosizioneColonna + 1
            .Visible = True
        End With
        panelCalcolo.Controls.Add(lblDefault)
        With chkDefault
            .PosizioneRiga = lblDefault.PosizioneRiga
            .PosizioneColonna = lblDefault.PosizioneColonna + 1
            .DataField = "HasDefault"
            .Visible = True
        End With
        panelCalcolo.Controls.Add(chkDefault)

        With optCalcolaGiorni
            .PosizioneRiga = optCalcolaOreMinuti.PosizioneRiga + 1
            .PosizioneColonna = optCalcolaOreMinuti.PosizioneColonna
            .IndiceDescrizione = 723
        End With
        panelCalcolo.Controls.Add(optCalcolaGiorni)

        panelAltro.PosizioneRiga = panelCalcolo.PosizioneRiga + 1
        Me.Controls.Add(panelAltro)

        With lblHasResiduo
            .IndiceDescrizione = 764
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAltro.Controls.Add(lblHasResiduo)
        With chkHasResiduo
            .PosizioneRiga = lblHasResiduo.PosizioneRiga
            .PosizioneColonna = lblHasResiduo.PosizioneColonna + 1
            .DataField = "HasResiduo"
        End With
        panelAltro.Controls.Add(chkHasResiduo)


        With lblColore
            .IndiceDescrizione = 75
            .PosizioneRiga = panelAltro.PosizioneRiga + 1
            .PosizioneColonna = lblDescrizione.PosizioneColonna
        End With
        Me.Controls.Add(lblColore)
        With txtColore
            .PosizioneRiga = lblColore.PosizioneRiga
            .PosizioneColonna = txtDescrizione.PosizioneColonna
            .AutoSize = False
            ' The preview text is placeholder content; it also appears as the DefaultValue of
            ' ColoreVisualizza when SALVA builds a new table.
            .Text = "0/24"
            ' Every pixel size on this form is multiplied by the screen factor; for example, a
            ' factor of 1.25 makes this label 125 pixels wide.
            .Width = 100 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        End With
        Me.Controls.Add(txtColore)

        btnColoreSfondo.IndiceDescrizione = 76
        Me.Controls.Add(btnColoreSfondo)
        btnColoreTesto.IndiceDescrizione = 77
        Me.Controls.Add(btnColoreTesto)

        cmbOrariMuovi.Visible = False
        Me.Controls.Add(cmbOrariMuovi)

        btnAnnulla.IndiceDescrizione = 9
        Me.Controls.Add(btnAnnulla)

        ' Runs after all controls are added because it positions the colour buttons and sizes the
        ' form from the real Left and Width values of the placed controls.
        ConfiguraOggetti()
        ' Checking the starting mode above is no user's edit.
        bModifica = False


        ' The combo is bound only when the archive file exists; otherwise it stays unbound until
        ' the first successful save.
        If FunzioniFiles.File.TestaEsistenza(GestioneOrariConfigurazione.FileArchivio) Then
            cmbOrariMuovi.DisplayMember = "Codice"
            cmbOrariMuovi.ValueMember = "Codice"
            cmbOrariMuovi.DataSource = GestioneOrariConfigurazione.Load("", False, False, False, False)
            bEsisteArchivio = True
        End If

        ' Opened from the menu's search with records present, the form goes straight to the search
        ' dialog, which then either shows this window or closes it.
        If RicercaDaMenu Then
            If GestioneOrariConfigurazione.dtArchivio.Rows.Count > 0 Then
                RicercaOrario()
                bModifica = False
            Else
                Me.Visible = True
            End If

        Else
            Me.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Enter is turned into Tab so that Return moves to the next field instead of confirming.
    ''' </summary>
    Private Sub Orari_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            System.Windows.Forms.SendKeys.Send(vbTab)
        Else
            ' A key press marks the record dirty only when the active control's text really
            ' differs from its old value, ignoring case and surrounding spaces; for example,
            ' typing over "Turno" with "turno " does not count as a change.
            If Not bModifica AndAlso Not TypeOf Me.ActiveControl Is Configurazioni.MyDataGrid Then
                'controllo modifica effettiva (oppure solo click)
                If Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then
                    bModifica = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Function keys go through the same FunzioniToolbar cases as the toolbar; only the browse keys
    ''' have no shortcut here.
    ''' </summary>
    Private Sub Orari_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Configurazione Orari")
            Else
                ConfigurazioniSoftware.Help_Avvia("Working Hours Configuration")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            FunzioniToolbar("TROVA")
        End If

    End Sub

    Private Sub Orari_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Answering No to the unsaved-changes question cancels the close and leaves the form open
        ' with its edits.
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), _
                        ConfigurazioniSoftware.DescrizioniInLingua(109), _
                        MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question, _
                        MessageBoxDefaultButton.Button2 _
                        ) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' The background image keeps its file until it is disposed.
        If Me.BackgroundImage IsNot Nothing Then Me.BackgroundImage.Dispose()
        Me.Dispose()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets up the tooltips, final layout and background after the standard configuration of the
    ''' form's objects.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' The key name is appended to the existing tooltip text with &=, so running this method a
        ' second time would repeat the suffix.
        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        With tlbBtnNuovo
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        End With
        With tlbBtnSalva
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        End With
        With tlbBtnAbbandona
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        End With
        With tlbBtnElimina
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        End With
        With tlbBtnTrova
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"
        End With

        ' Both panels line up with the description box, so the options sit in the same column as
        ' the text fields.
        panelCalcolo.Left = txtDescrizione.Left
        panelAltro.Left = panelCalcolo.Left

        btnColoreSfondo.Width = 120 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        btnColoreSfondo.Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnColoreSfondo.Left = txtColore.Left + txtColore.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The button is centred vertically on the preview; for example, a preview 24 high and a
        ' button 30 high give Top = preview Top + (24 - 30) / 2 = preview Top - 3.
        btnColoreSfondo.Top = txtColore.Top + (txtColore.Height - btnColoreSfondo.Height) / 2

        btnColoreTesto.Width = btnColoreSfondo.Width
        btnColoreTesto.Height = btnColoreSfondo.Height
        btnColoreTesto.Left = btnColoreSfondo.Left + btnColoreSfondo.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        btnColoreTesto.Top = btnColoreSfondo.Top

        ' BordoDestro is the right edge of whichever is wider, the description box or the pair of
        ' colour buttons, and the cancel button is right-aligned to that edge.
        Dim BordoDestro As Integer = txtDescrizione.Left + txtDescrizione.Width
        If (btnColoreTesto.Left + btnColoreTesto.Width) > BordoDestro Then
            BordoDestro = btnColoreTesto.Left + btnColoreTesto.Width
        End If

        btnAnnulla.Top = txtColore.Top + txtColore.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Left = BordoDestro - btnAnnulla.Width

        ' The form size is derived from the cancel button's position plus fixed margins, so moving
        ' any control above it changes the window size.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The background image is loaded only when an option path is set and the file exists on
        ' disk.
        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
                Me.BackgroundImage = System.Drawing.Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
            End If
        End If

        ' The toolbar's tooltip area is pinned to the right edge of the final form width, which is
        ' why this follows the sizing above.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

#End Region

#Region "Eventi Lan"
    ''' <summary>
    ''' Both radio buttons share this handler, so one switch raises it twice. It also fires when
    ''' VisualizzaDati sets the mode from a row, which is why callers clear bModifica after
    ''' VisualizzaDati.
    ''' </summary>
    Private Sub optCalcolo_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optCalcolaGiorni.CheckedChanged, optCalcolaOreMinuti.CheckedChanged
        ' The default flag applies only to hours-and-minutes types, so it is hidden in days mode.
        lblDefault.Visible = optCalcolaOreMinuti.Checked
        chkDefault.Visible = optCalcolaOreMinuti.Checked

        bModifica = True

    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        ' The button's Tag, set in Load, selects the action; HELP is handled here directly because
        ' FunzioniToolbar has no case for it.
        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                FunzioniToolbar("NUOVO")
            Case "SALVA"
                FunzioniToolbar("SALVA")
            Case "ABBANDONA"
                FunzioniToolbar("ABBANDONA")
            Case "ELIMINA"
                FunzioniToolbar("ELIMINA")
            Case "PRIMO"
                FunzioniToolbar("PRIMO")
            Case "PRECEDENTE"
                FunzioniToolbar("PRECEDENTE")
            Case "SUCCESSIVO"
                FunzioniToolbar("SUCCESSIVO")
            Case "ULTIMO"
                FunzioniToolbar("ULTIMO")
            Case "TROVA"
                FunzioniToolbar("TROVA")
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Configurazione Orari")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Working Hours Configuration")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Actions that would replace the shown record first ask to discard unsaved changes, and stop
    ''' if the user answers No.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "NUOVO"
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), _
                                          ConfigurazioniSoftware.DescrizioniInLingua(109), _
                                          MessageBoxButtons.YesNo, _
                                          MessageBoxIcon.Question, _
                                          MessageBoxDefaultButton.Button2 _
                                          ) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If

                End If

                Me.Cursor = Cursors.WaitCursor

                ' Clears the form's bound fields; the preview colours and the hidden code are then
                ' reset by hand so that the next save is treated as a new record.
                ConfigurazioniSoftware.AzzeraForm(Me)

                txtColore.BackColor = Me.BackColor
                txtColore.ForeColor = Me.ForeColor
                txtCodice.Text = String.Empty
                bModifica = False

                Me.Cursor = Cursors.Default

            Case "SALVA"
                Me.Cursor = Cursors.WaitCursor

                ' An empty code means a new record: the first record ever gets a table built from
                ' the form's bound fields plus the columns set by this code, and later ones take
                ' the number from GetFreeNumber.
                If txtCodice.Text.Trim.Length = 0 Then
                    If Not bEsisteArchivio Then
                        GestioneOrariConfigurazione.dtArchivio = ConfigurazioniSoftware.CreateTable(Me)
                        With GestioneOrariConfigurazione.dtArchivio
                            .Columns.Add("DefinisciGiorni", GetType(System.Boolean))
                            .Columns.Add("ColoreSfondo", GetType(System.String))
                            .Columns.Add("ColoreTesto", GetType(System.String))
                            .Columns.Add("ColoreVisualizza", GetType(System.String))
                            ' New rows get this text unless they are set otherwise; nothing in
                            ' this class writes ColoreVisualizza.
                            .Columns("ColoreVisualizza").DefaultValue = "0/24"
                        End With
                        txtCodice.Text = "1"
                    Else
                        txtCodice.Text = GestioneOrariConfigurazione.GetFreeNumber.ToString
                    End If

                    ' The row is added before validation; a refused one is removed again below.
                    RowOrario = GestioneOrariConfigurazione.dtArchivio.Rows.Add()
                End If

                If ConfigurazioniSoftware.SalvataggioDati(Me, RowOrario) Then
                    'salvataggio riuscito
                    RowOrario("ColoreSfondo") = txtColore.BackColor.ToArgb.ToString.Trim()
                    RowOrario("ColoreTesto") = txtColore.ForeColor.ToArgb.ToString.Trim()

                    If optCalcolaGiorni.Checked Then
                        RowOrario("DefinisciGiorni") = True
                    Else
                        RowOrario("DefinisciGiorni") = False

                    End If

                    bEsisteArchivio = True

                    bModifica = False

                    If cmbOrariMuovi.DataSource Is Nothing Then
                        cmbOrariMuovi.DisplayMember = "Codice"
                        cmbOrariMuovi.ValueMember = "Codice"
                    End If
                    ' The navigation combo is rebound after every save so that a newly added code
                    ' is included in browsing.
                    cmbOrariMuovi.DataSource = GestioneOrariConfigurazione.Load("", False, False, False, False)

                    ' Setting the combo text to the saved code moves the cursor to this record, so
                    ' the next PRECEDENTE or SUCCESSIVO starts from it.
                    cmbOrariMuovi.Text = txtCodice.Text

                ElseIf IsDBNull(RowOrario("Codice")) Then
                    ' A refused new record leaves no row behind, and the next save takes a code again.
                    GestioneOrariConfigurazione.dtArchivio.Rows.Remove(RowOrario)
                    txtCodice.Text = String.Empty
                End If

                ' The table is written out whether or not SalvataggioDati succeeded.
                GestioneOrariConfigurazione.SaveTable()

                Me.Cursor = Cursors.Default

            Case "ABBANDONA"
                Me.Cursor = Cursors.WaitCursor

                ' With no code the form is simply emptied; with a code the edits are thrown away
                ' by refilling the form from RowOrario, which in this class receives form values
                ' only through SALVA.
                If txtCodice.Text.Length = 0 Then
                    'inserimento dati
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtColore.BackColor = Me.BackColor
                    txtColore.ForeColor = Me.ForeColor
                    txtCodice.Text = String.Empty
                Else
                    'modifica dati esistenti
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    ConfigurazioniSoftware.RiempiForm(Me, RowOrario)
                    VisualizzaDati()
                End If

                bModifica = False

                Me.Cursor = Cursors.Default

            Case "ELIMINA"
                'controllo e cancello
                If txtCodice.Text.Trim.Length = 0 Then
                    Exit Sub
                ElseIf txtCodice.Text.Trim = "0" Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(124), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' The confirmation message includes the description, and No is the default button,
                ' so pressing Enter keeps the record.
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(117) & Environment.NewLine & _
                                      txtDescrizione.Text.Trim & " ?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), _
                                      MessageBoxButtons.YesNo, _
                                      MessageBoxIcon.Question, _
                                      MessageBoxDefaultButton.Button2 _
                                      ) = Windows.Forms.DialogResult.No Then

                    Exit Sub
                End If

                Me.Cursor = Cursors.WaitCursor

                'ok, posso cancellare
                GestioneOrariConfigurazione.dtArchivio.Rows.Remove(RowOrario)

                GestioneOrariConfigurazione.SaveTable()

                ConfigurazioniSoftware.AzzeraForm(Me)
                txtColore.BackColor = Me.BackColor
                txtColore.ForeColor = Me.ForeColor
                txtCodice.Text = String.Empty

                bModifica = False

                Me.Cursor = Cursors.Default

            Case "PRIMO"
                ' Each browse case selects a combo index, looks up the row by the selected Codice,
                ' fills the form and then shows the mode and colours through VisualizzaDati.
                If GestioneOrariConfigurazione.dtArchivio.Rows.Count = 0 Then Exit Sub

                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & _
                                     ConfigurazioniSoftware.DescrizioniInLingua(108), _
                                     ConfigurazioniSoftware.DescrizioniInLingua(109), _
                                     MessageBoxButtons.YesNo, _
                                     MessageBoxIcon.Question, _
                                     MessageBoxDefaultButton.Button2 _
                                     ) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                Me.Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbOrariMuovi.SelectedIndex = 0
                RowOrario = GestioneOrariConfigurazione.GetOrarioConfiguraRow(cmbOrariMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowOrario)
                VisualizzaDati()
                bModifica = False
                Me.Cursor = Cursors.Default

            Case "PRECEDENTE"

                ' There is no earlier record at index 0, and an empty combo text means no record
                ' is current; for example, at index 3 the target below is index 2.
                If GestioneOrariConfigurazione.dtArchivio.Rows.Count = 0 OrElse cmbOrariMuovi.SelectedIndex = 0 OrElse cmbOrariMuovi.Text.Trim.Length = 0 Then Exit Sub
                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & _
                                      ConfigurazioniSoftware.DescrizioniInLingua(108), _
                                      ConfigurazioniSoftware.DescrizioniInLingua(109), _
                                      MessageBoxButtons.YesNo, _
                                      MessageBoxIcon.Question, _
                                      MessageBoxDefaultButton.Button2 _
                                      ) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                Me.Cursor = Cursors.WaitCursor
                ' The current index is read before AzzeraForm, and the combo is moved to 0 and
                ' then to the target index.
                Dim cmbOldIndex As Integer = cmbOrariMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbOrariMuovi.SelectedIndex = 0
                cmbOrariMuovi.SelectedIndex = cmbOldIndex - 1

                RowOrario = GestioneOrariConfigurazione.GetOrarioConfiguraRow(cmbOrariMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowOrario)
                VisualizzaDati()
                bModifica = False
                Me.Cursor = Cursors.Default
            Case "SUCCESSIVO"

                ' Stops on the last item; for example, with 5 items there is no next record when
                ' the index is 4.
                If GestioneOrariConfigurazione.dtArchivio.Rows.Count = 0 OrElse cmbOrariMuovi.SelectedIndex = (cmbOrariMuovi.Items.Count - 1) OrElse cmbOrariMuovi.Text.Trim.Length = 0 Then Exit Sub
                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & _
                                      ConfigurazioniSoftware.DescrizioniInLingua(108), _
                                      ConfigurazioniSoftware.DescrizioniInLingua(109), _
                                      MessageBoxButtons.YesNo, _
                                      MessageBoxIcon.Question, _
                                      MessageBoxDefaultButton.Button2 _
                                      ) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                Me.Cursor = Cursors.WaitCursor
                Dim cmbOldIndex As Integer = cmbOrariMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbOrariMuovi.SelectedIndex = 0
                cmbOrariMuovi.SelectedIndex = cmbOldIndex + 1

                RowOrario = GestioneOrariConfigurazione.GetOrarioConfiguraRow(cmbOrariMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowOrario)
                VisualizzaDati()
                bModifica = False
                Me.Cursor = Cursors.Default

            Case "ULTIMO"
                ' AndAlso binds tighter than OrElse, so this exits when the table is empty, or
                ' when there are changes and the user answers No.
                If GestioneOrariConfigurazione.dtArchivio.Rows.Count = 0 OrElse bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & _
                                     ConfigurazioniSoftware.DescrizioniInLingua(108), _
                                     ConfigurazioniSoftware.DescrizioniInLingua(109), _
                                     MessageBoxButtons.YesNo, _
                                     MessageBoxIcon.Question, _
                                     MessageBoxDefaultButton.Button2 _
                                     ) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                Me.Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbOrariMuovi.SelectedIndex = cmbOrariMuovi.Items.Count - 1
                RowOrario = GestioneOrariConfigurazione.GetOrarioConfiguraRow(cmbOrariMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowOrario)
                VisualizzaDati()
                bModifica = False

                Me.Cursor = Cursors.Default

            Case "TROVA"
                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & _
                                             ConfigurazioniSoftware.DescrizioniInLingua(108), _
                                             ConfigurazioniSoftware.DescrizioniInLingua(109), _
                                             MessageBoxButtons.YesNo, _
                                             MessageBoxIcon.Question, _
                                             MessageBoxDefaultButton.Button2 _
                                             ) = Windows.Forms.DialogResult.No Then

                    Exit Sub
                End If

                RicercaOrario()
                ' Cleared after the search because RicercaOrario fills the form, which marks it
                ' dirty through the mode handler.
                bModifica = False
        End Select

    End Sub

    ''' <summary>
    ''' Needs RowOrario to be set and to have the DefinisciGiorni and colour columns; the form is
    ''' filled from the row's other fields before this runs.
    ''' </summary>
    Private Sub VisualizzaDati()
        If RowOrario("DefinisciGiorni") Then
            optCalcolaGiorni.Checked = True
        Else
            optCalcolaOreMinuti.Checked = True

        End If

        ' The form's own colours are the fallback for a missing or blank stored colour.
        txtColore.BackColor = Me.BackColor
        txtColore.ForeColor = Me.ForeColor
        Try

            If RowOrario("ColoreSfondo") IsNot System.DBNull.Value AndAlso RowOrario("ColoreSfondo").ToString.Trim.Length <> 0 Then
                ' The stored text is converted to an Integer for FromArgb; if any conversion
                ' throws, the Catch leaves whatever colours were already set.
                txtColore.BackColor = Drawing.Color.FromArgb(RowOrario("ColoreSfondo"))
            End If
            If RowOrario("ColoreTesto") IsNot System.DBNull.Value AndAlso RowOrario("ColoreTesto").ToString.Trim.Length <> 0 Then
                txtColore.ForeColor = Drawing.Color.FromArgb(RowOrario("ColoreTesto"))
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing until an archive exists. The form is hidden while the modal search is open, and
    ''' cancelling the search closes this window entirely.
    ''' </summary>
    Private Sub RicercaOrario()
        If bEsisteArchivio Then
            With New Global.Ricerca.Orari
                Me.Visible = False
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                .dtOrari = GestioneOrariConfigurazione.dtArchivio
                .ShowDialog()
                If .bSeleziona Then
                    RowOrario = .RowOrario
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtColore.BackColor = Me.BackColor

                    txtColore.ForeColor = Me.ForeColor

                    txtCodice.Text = String.Empty
                    ' A confirmed selection can still return no row, in which case the form stays
                    ' empty as if it held a new record.
                    If Not RowOrario Is Nothing Then
                        ConfigurazioniSoftware.RiempiForm(Me, RowOrario)
                        VisualizzaDati()
                        ' Moves the navigation cursor to the found record, so browsing continues
                        ' from it.
                        cmbOrariMuovi.Text = txtCodice.Text
                    End If
                    Me.Visible = True
                Else
                    Me.Close()

                End If
                .Dispose()
            End With

        End If

    End Sub

    ''' <summary>
    ''' Both colour buttons share this handler, and the sender decides which preview colour is shown
    ''' and changed; cancelling the dialog keeps the current colour.
    ''' </summary>
    Private Sub btnColore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColoreSfondo.Click, btnColoreTesto.Click
        Dim ColoreDialog As New Windows.Forms.ColorDialog

        With ColoreDialog
            If sender Is btnColoreSfondo Then
                .Color = txtColore.BackColor
            ElseIf sender Is btnColoreTesto Then
                .Color = txtColore.ForeColor
            End If

            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If sender Is btnColoreSfondo Then
                    txtColore.BackColor = .Color
                ElseIf sender Is btnColoreTesto Then
                    txtColore.ForeColor = .Color
                End If
                bModifica = True
            End If

        End With

        ColoreDialog.Dispose()

    End Sub

#End Region

#Region "Property"

    ''' <summary>
    ''' Read only in Load, so it must be assigned before the form is shown for the search-first
    ''' start to take effect.
    ''' </summary>
    Public Property RicercaDaMenu() As Boolean
        Get
            Return _RicercaDaMenu
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _RicercaDaMenu Then
                _RicercaDaMenu = Value
            End If
        End Set
    End Property

#End Region

End Class
