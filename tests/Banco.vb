''' <summary>
''' Drives the window as its user does: function keys, toolbar buttons and typing go through the
''' form's own event methods, and each dialog that an action opens is answered by the next of the
''' answers given beforehand (No when none is left), its caption and message kept in Dialoghi.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Module Banco
    Private Const Nascosti As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    Public ReadOnly Dialoghi As New List(Of String)
    Private ReadOnly Risposte As New Queue(Of Action(Of Form))
    <ThreadStatic> Private Orologio As Timer

    Public ReadOnly Si As Action(Of Form) = Sub(Dialogo) Dialogo.DialogResult = DialogResult.Yes
    Public ReadOnly Annulla As Action(Of Form) = Sub(Dialogo) Dialogo.CancelButton.PerformClick()

    Public Function Avvia(ByVal Cartella As String, Optional ByVal Lingua As String = "ITALIANO", Optional ByVal DaMenu As Boolean = False, Optional ByVal Sfondo As String = "") As Configura
        If Orologio Is Nothing Then
            Orologio = New Timer With {.Interval = 20}
            AddHandler Orologio.Tick, AddressOf Orologio_Tick
            Orologio.Start()
        End If
        Dim Software As New Configurazioni.ConfigurazioniSoftware
        Software.CurrentOptions.CartellaArchivi = Cartella
        Software.CurrentOptions.LinguaUtente = Lingua
        Software.CurrentOptions.FileSfondo = Sfondo
        Dim Finestra As New Configura With {.ConfigurazioniSoftware = Software, .RicercaDaMenu = DaMenu}
        Finestra.Show()
        Return Finestra
    End Function

    Public Function NuovaCartella() As String
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(Cartella)
        Return Cartella
    End Function

    ''' <summary>
    ''' A private field of the object; a WithEvents field is kept under its name with a leading _.
    ''' </summary>
    Public Function Campo(ByVal Oggetto As Object, ByVal Nome As String) As Object
        Return If(Oggetto.GetType.GetField(Nome, Nascosti), Oggetto.GetType.GetField("_" & Nome, Nascosti)).GetValue(Oggetto)
    End Function

    Public Sub Evento(ByVal Oggetto As Object, ByVal Metodo As String, ByVal Argomenti As EventArgs)
        Oggetto.GetType.GetMethod(Metodo, Nascosti).Invoke(Oggetto, {Argomenti})
    End Sub

    Public Sub Tasto(ByVal Finestra As Form, ByVal Codice As Keys)
        Evento(Finestra, "OnKeyDown", New KeyEventArgs(Codice))
    End Sub

    Public Sub Pulsante(ByVal Finestra As Form, ByVal Nome As String)
        Evento(Campo(Finestra, "tlbStandard"), "OnButtonClick", New ToolBarButtonClickEventArgs(Campo(Finestra, Nome)))
    End Sub

    ''' <summary>
    ''' Types Testo into the description as a user who enters the field and types its last key.
    ''' </summary>
    Public Sub Digita(ByVal Finestra As Configura, ByVal Testo As String)
        CType(Campo(Finestra, "btnAnnulla"), Button).Focus()
        Descrizione(Finestra).Focus()
        Application.DoEvents()
        Descrizione(Finestra).Text = Testo
        Evento(Finestra, "OnKeyPress", New KeyPressEventArgs("x"c))
    End Sub

    Public Function Descrizione(ByVal Finestra As Configura) As TextBox
        Return Campo(Finestra, "txtDescrizione")
    End Function

    Public Sub Salva(ByVal Finestra As Configura, ByVal ParamArray Testi() As String)
        For Each Testo As String In Testi
            Tasto(Finestra, Keys.F2)
            Descrizione(Finestra).Text = Testo
            Tasto(Finestra, Keys.F3)
        Next
    End Sub

    Public Sub Rispondi(ByVal ParamArray Azioni() As Action(Of Form))
        Dialoghi.Clear()
        Array.ForEach(Azioni, AddressOf Risposte.Enqueue)
    End Sub

    Public Function Colore(ByVal Scelto As Color) As Action(Of Form)
        Return Sub(Dialogo)
                   CType(Campo(Dialogo, "owner"), ColorDialog).Color = Scelto
                   Dialogo.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>
    ''' Narrows the search dialog by Filtro and confirms the first listed row, keeping how many are
    ''' listed in Elencati.
    ''' </summary>
    Public Elencati As Integer
    Public Function Scegli(ByVal Filtro As String) As Action(Of Form)
        Return Sub(Dialogo)
                   CType(Campo(Dialogo, "txtFiltro"), TextBox).Text = Filtro
                   Elencati = CType(Campo(Dialogo, "grdOrari"), DataGridView).Rows.Count
                   Dialogo.AcceptButton.PerformClick()
               End Sub
    End Function

    Private Sub Orologio_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim Dialogo As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(Aperto) Aperto.Modal AndAlso Aperto.Tag Is Nothing)
        If Dialogo Is Nothing Then Return
        Dialogo.Tag = Dialogo.Text
        Dim Messaggio As Reflection.FieldInfo = Dialogo.GetType.GetField("msgbox_text", Nascosti)
        Dialoghi.Add(Dialogo.Text & ": " & If(Messaggio Is Nothing, "", Messaggio.GetValue(Dialogo)))
        Try
            If Risposte.Count = 0 Then Dialogo.DialogResult = DialogResult.No Else Risposte.Dequeue()(Dialogo)
        Catch Errore As Exception
            ' A failing answer closes its dialog, so that the test goes on to fail instead of waiting.
            Dialoghi.Add(Errore.Message)
            Dialogo.Close()
        End Try
    End Sub
End Module
