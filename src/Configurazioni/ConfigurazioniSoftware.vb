Namespace Global.Configurazioni

    ''' <summary>
    ''' The suite's settings and services for its windows: the user's options, the texts in the user's
    ''' language, the standard look and layout of a form, and the transfer of a form's bound fields
    ''' (the controls with a DataField) to and from an archive row.
    ''' </summary>
    Public Class ConfigurazioniSoftware
        Private Shared ReadOnly CartellaProgramma As String = AppDomain.CurrentDomain.BaseDirectory

        ''' <summary>
        ''' Each line of Lingue.txt: index, Italian text, English text, separated by tabs.
        ''' </summary>
        Private Shared ReadOnly Descrizioni As Dictionary(Of Integer, String()) = _
            IO.File.ReadAllLines(IO.Path.Combine(CartellaProgramma, "Lingue.txt")).Select(Function(Riga) Riga.Split(ControlChars.Tab)).ToDictionary(Function(Campi) CInt(Campi(0)))

        Public ReadOnly CurrentOptions As New Opzioni
        Public ReadOnly imlStandard As New ImageList

        ''' <summary>
        ''' The options in the appSettings of the program's settings file (Orari.exe.config); an
        ''' absent setting takes its default.
        ''' </summary>
        Public Class Opzioni
            Public LinguaUtente As String = Impostazione("LinguaUtente", "ITALIANO")
            Public FileSfondo As String = Impostazione("FileSfondo", "")
            Public FileHelp As String = Impostazione("FileHelp", "Orari.chm")
            Public CartellaArchivi As String = IO.Path.Combine(CartellaProgramma, Impostazione("CartellaArchivi", ""))

            Private Shared Function Impostazione(ByVal Nome As String, ByVal Predefinito As String) As String
                Return If(Configuration.ConfigurationManager.AppSettings(Nome), Predefinito)
            End Function
        End Class

        Public Class Constants
            Public Class Application
                Public Shared ReadOnly Versione As String = GetType(Constants).Assembly.GetName.Version.ToString
            End Class

            ''' <summary>
            ''' Pixel sizes are laid out for a 1024 x 768 screen and multiplied by these factors.
            ''' </summary>
            Public Class Screen
                Public Shared ReadOnly Width_FattoreMoltiplicativo As Single = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 1024
                Public Shared ReadOnly Height_FattoreMoltiplicativo As Single = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 768
                Friend Shared ReadOnly LarghezzaColonna As Integer = 150 * Width_FattoreMoltiplicativo
            End Class

            Public Class Key
                Public Const Help As Keys = Keys.F1
                Public Const Nuovo As Keys = Keys.F2
                Public Const Salva As Keys = Keys.F3
                Public Const Abbandona As Keys = Keys.F4
                Public Const Elimina As Keys = Keys.F5
                Public Const Ricerca As Keys = Keys.F6
            End Class

            ''' <summary>
            ''' Indexes of DescrizioniInLingua.
            ''' </summary>
            Public Class Messages
                Public Const Attenzione As Integer = 2
                Friend Const CampoObbligatorio As Integer = 6
            End Class
        End Class

        Public Sub New()
            For Each Chiave As String In {"HELP", "NUOVO", "SALVA", "ABBANDONA", "ELIMINA", "PRIMO", "PRECEDENTE", "SUCCESSIVO", "ULTIMO", "TROVA"}
                ' The toolbar art is missing: each key has a blank placeholder.
                imlStandard.Images.Add(Chiave, New Bitmap(16, 16))
            Next
        End Sub

        Public Function DescrizioniInLingua(ByVal Indice As Integer) As String
            Dim Testi() As String = Nothing
            If Not Descrizioni.TryGetValue(Indice, Testi) Then Return String.Empty
            Return Testi(If(CurrentOptions.LinguaUtente = "ITALIANO", 1, 2))
        End Function

        Public Sub Help_Avvia(ByVal Argomento As String)
            Help.ShowHelp(Nothing, CurrentOptions.FileHelp, HelpNavigator.KeywordIndex, Argomento)
        End Sub

        ''' <summary>
        ''' The standard look; KeyPreview lets the form's KeyPress and KeyDown see the keys typed in
        ''' its fields.
        ''' </summary>
        Public Sub DefinizioneObjStd(ByVal Form As Form, ByVal Titolo As String)
            Form.Text = Titolo
            Form.KeyPreview = True
            Form.FormBorderStyle = FormBorderStyle.FixedSingle
            Form.MaximizeBox = False
        End Sub

        ''' <summary>
        ''' Gives the controls of Contenitore (the form when Nothing) their texts and tooltips, and
        ''' lays out those with a PosizioneRiga: rows stacked by their real heights below the
        ''' toolbar, each column to the right of the widest control of the one before. Rows restart
        ''' at 1 in each panel, and the panel is sized to its contents.
        ''' </summary>
        Public Sub ConfigurazioneStandardOggetti(ByVal Form As Form, ByVal Contenitore As Control)
            If Contenitore Is Nothing Then Contenitore = Form
            Dim Margine As Integer = 10 * Constants.Screen.Height_FattoreMoltiplicativo
            Dim Top As Integer = Margine
            Dim Posizionati As New List(Of Object)

            For Each Oggetto As Object In Contenitore.Controls
                If Proprieta(Oggetto, "IndiceDescrizione") > 0 Then Oggetto.Text = DescrizioniInLingua(Oggetto.IndiceDescrizione)
                If TypeOf Oggetto Is MyPanel Then ConfigurazioneStandardOggetti(Form, Oggetto)
                If TypeOf Oggetto Is ToolBar Then
                    For Each Pulsante As Object In Oggetto.Buttons
                        If Proprieta(Pulsante, "IndiceDescrizione") > 0 Then Pulsante.ToolTipText = DescrizioniInLingua(Pulsante.IndiceDescrizione)
                    Next
                    Top += Oggetto.Bottom
                End If
                If Proprieta(Oggetto, "PosizioneRiga") > 0 Then Posizionati.Add(Oggetto)
                AddHandler CType(Oggetto, Control).Enter, AddressOf OggettoAttivo
            Next

            For Each Riga In Posizionati.GroupBy(Function(Oggetto) Oggetto.PosizioneRiga).OrderBy(Function(Gruppo) Gruppo.Key)
                Dim Altezza As Integer = Riga.Max(Function(Oggetto) Oggetto.Height)
                For Each Oggetto In Riga
                    Oggetto.Top = Top + (Altezza - Oggetto.Height) \ 2
                Next
                Top += Altezza + Margine
            Next

            Dim Left As Integer = Margine
            For Each Colonna In Posizionati.Where(Function(Oggetto) Proprieta(Oggetto, "PosizioneColonna") > 0).GroupBy(Function(Oggetto) Oggetto.PosizioneColonna).OrderBy(Function(Gruppo) Gruppo.Key)
                For Each Oggetto In Colonna
                    Oggetto.Left = Left
                Next
                Left = Colonna.Max(Function(Oggetto) Oggetto.Right) + Margine
            Next

            If TypeOf Contenitore Is MyPanel Then Contenitore.Size = New Size(Left, Top)
        End Sub

        ''' <summary>
        ''' Keeps MyObjDefinition.objActiveControl on the control that takes the focus.
        ''' </summary>
        Private Sub OggettoAttivo(ByVal sender As Object, ByVal e As EventArgs)
            MyObjDefinition.objActiveControl = New MyObjDefinition With {.Oggetto = sender, .OldValue = sender.Text}
        End Sub

        Public Sub AzzeraForm(ByVal Form As Form)
            For Each Oggetto As Object In OggettiCollegati(Form)
                If TypeOf Oggetto Is CheckBox Then Oggetto.Checked = False Else Oggetto.Text = String.Empty
            Next
        End Sub

        Public Sub RiempiForm(ByVal Form As Form, ByVal Riga As DataRow)
            For Each Oggetto As Object In OggettiCollegati(Form)
                Dim Valore As Object = Riga(Oggetto.DataField)
                If TypeOf Oggetto Is CheckBox Then Oggetto.Checked = Not IsDBNull(Valore) AndAlso Valore Else Oggetto.Text = Valore.ToString
            Next
        End Sub

        ''' <summary>
        ''' A table named after the form, with a column for each bound field: whole numbers for a
        ''' MyNumericBox, true or false for a check box, text for the others.
        ''' </summary>
        Public Function CreateTable(ByVal Form As Form) As DataTable
            Dim Tabella As New DataTable(Form.GetType.Name)
            For Each Oggetto As Object In OggettiCollegati(Form)
                Tabella.Columns.Add(Oggetto.DataField, If(TypeOf Oggetto Is CheckBox, GetType(Boolean), If(TypeOf Oggetto Is MyNumericBox, GetType(Integer), GetType(String))))
            Next
            Return Tabella
        End Function

        ''' <summary>
        ''' Writes the bound fields into Riga, once every MyTextBox among them is filled in; an empty
        ''' one is reported, takes the focus, and nothing is written.
        ''' </summary>
        Public Function SalvataggioDati(ByVal Form As Form, ByVal Riga As DataRow) As Boolean
            For Each Oggetto As Object In OggettiCollegati(Form)
                If TypeOf Oggetto Is MyTextBox AndAlso Oggetto.Text.Trim.Length = 0 Then
                    MessageBox.Show(DescrizioniInLingua(Constants.Messages.CampoObbligatorio), DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Oggetto.Focus()
                    Return False
                End If
            Next
            For Each Oggetto As Object In OggettiCollegati(Form)
                If TypeOf Oggetto Is CheckBox Then Riga(Oggetto.DataField) = Oggetto.Checked Else Riga(Oggetto.DataField) = If(Oggetto.Text.Length = 0, DBNull.Value, Oggetto.Text)
            Next
            Return True
        End Function

        Private Iterator Function OggettiCollegati(ByVal Contenitore As Control) As IEnumerable(Of Control)
            For Each Oggetto As Control In Contenitore.Controls
                If Proprieta(Oggetto, "DataField") <> "" Then Yield Oggetto
                For Each Figlio As Control In OggettiCollegati(Oggetto)
                    Yield Figlio
                Next
            Next
        End Function

        ''' <summary>
        ''' The value of a suite property of the object, Nothing when its class has no such property.
        ''' </summary>
        Private Shared Function Proprieta(ByVal Oggetto As Object, ByVal Nome As String) As Object
            Dim Informazioni As Reflection.PropertyInfo = Oggetto.GetType.GetProperty(Nome)
            Return If(Informazioni Is Nothing, Nothing, Informazioni.GetValue(Oggetto, Nothing))
        End Function
    End Class

End Namespace
