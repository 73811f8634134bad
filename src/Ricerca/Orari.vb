' Lists an archive table that the caller supplies and lets the user pick one row. Orari_Load
' places the filter row through the suite's layout, sizes the grid and buttons from that row's
' positions, and binds the grid to a view from OrariConfigurazione. Each change of the filter
' swaps in a new view. Enter in the grid, a double click on a row and the confirm button all end
' in Conferma. ConfigurazioniSoftware and dtOrari must be set before the form loads, since
' Orari_Load uses both.
Namespace Global.Ricerca

    ''' <summary>
    ''' The search dialog of working-hour types: lists the code and description of the records of
    ''' dtOrari, narrowed by the description typed in the filter field. Confirming (its button,
    ''' Enter or a double click on a row) sets bSeleziona and RowOrario, the chosen row or Nothing
    ''' when no row is chosen; cancelling leaves bSeleziona False.
    ''' </summary>
    Public Class Orari
        Inherits Configurazioni.MyForm

        Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
        ''' <summary>
        ''' Becomes GestioneOrari.dtArchivio; when it already has columns, Load reads no file, so
        ''' the grid shows these very rows.
        ''' </summary>
        Public dtOrari As DataTable
        Public bSeleziona As Boolean
        Public RowOrario As DataRow

        ''' <summary>
        ''' Constructor numbers are widths in grid columns: 1 is 150 pixels and 2 is 300 on a
        ''' 1024-wide screen.
        ''' </summary>
        Private ReadOnly lblFiltro As New Configurazioni.MyLabel(1)
        Private WithEvents txtFiltro As New Configurazioni.MyTextBox(2)
        Private WithEvents grdOrari As New Configurazioni.MyDataGrid
        Private WithEvents btnConferma As New Configurazioni.MyButton(1)
        Private ReadOnly btnAnnulla As New Configurazioni.MyButton(1)
        Private ReadOnly GestioneOrari As New Configurazioni.OrariConfigurazione

        Private Sub Orari_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ConfigurazioniSoftware.DefinizioneObjStd(Me, ConfigurazioniSoftware.DescrizioniInLingua(47))

            With lblFiltro
                .IndiceDescrizione = 74
                .PosizioneRiga = 1
                .PosizioneColonna = 1
            End With
            ' Same row, next column, so the layout puts the box to the right of the label with one
            ' margin between them.
            txtFiltro.PosizioneRiga = lblFiltro.PosizioneRiga
            txtFiltro.PosizioneColonna = lblFiltro.PosizioneColonna + 1
            btnConferma.IndiceDescrizione = 4
            btnAnnulla.IndiceDescrizione = 9
            btnAnnulla.DialogResult = DialogResult.Cancel
            ' Added before the layout call, which walks only Controls. The grid and buttons have
            ' no row, so the lines below place them.
            Controls.AddRange(New Control() {lblFiltro, txtFiltro, grdOrari, btnConferma, btnAnnulla})
            ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

            grdOrari.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Codice", .HeaderText = ConfigurazioniSoftware.DescrizioniInLingua(5)})
            grdOrari.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Descrizione", .HeaderText = ConfigurazioniSoftware.DescrizioniInLingua(74), .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
            ' Spans from the label's left to the box's right, one lblFiltro.Top below the box; it
            ' is 200 pixels tall on a 768-high screen.
            grdOrari.SetBounds(lblFiltro.Left, txtFiltro.Bottom + lblFiltro.Top, txtFiltro.Right - lblFiltro.Left, 200 * Configurazioni.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            btnAnnulla.Location = New Point(grdOrari.Right - btnAnnulla.Width, grdOrari.Bottom + lblFiltro.Top)
            btnConferma.Location = New Point(btnAnnulla.Left - btnConferma.Width - lblFiltro.Left, btnAnnulla.Top)
            ClientSize = New Size(grdOrari.Right + lblFiltro.Left, btnAnnulla.Bottom + lblFiltro.Left)
            AcceptButton = btnConferma
            CancelButton = btnAnnulla
            StartPosition = FormStartPosition.CenterScreen

            GestioneOrari.dtArchivio = dtOrari
            grdOrari.DataSource = GestioneOrari.Load("", False, False, False, False)
        End Sub

        Private Sub txtFiltro_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFiltro.TextChanged
            grdOrari.DataSource = GestioneOrari.Load(txtFiltro.Text, False, False, False, False)
        End Sub

        Private Sub grdOrari_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles grdOrari.KeyDown
            If e.KeyCode = Keys.Enter Then
                ' Keeps the grid from moving to the next row before Conferma reads the current
                ' one.
                e.Handled = True
                Conferma()
            End If
        End Sub

        Private Sub grdOrari_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdOrari.CellDoubleClick
            ' Row -1 is the header, which does not confirm.
            If e.RowIndex >= 0 Then Conferma()
        End Sub

        Private Sub btnConferma_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConferma.Click
            Conferma()
        End Sub

        Private Sub Conferma()
            bSeleziona = True
            ' CurrentRow is Nothing when the filter matches no record; Row is the DataRow behind
            ' the view, the same row the table holds.
            RowOrario = If(grdOrari.CurrentRow Is Nothing, Nothing, CType(grdOrari.CurrentRow.DataBoundItem, DataRowView).Row)
            Close()
        End Sub
    End Class

End Namespace
