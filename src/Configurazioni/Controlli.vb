Namespace Global.Configurazioni

    ''' <summary>
    ''' The suite's controls. ConfigurazioniSoftware.ConfigurazioneStandardOggetti reads their
    ''' IndiceDescrizione (the text in the user's language), PosizioneRiga and PosizioneColonna (the
    ''' layout grid, from 1; 0 leaves the control to its form) and DataField (the archive column the
    ''' control shows). The Integer of a constructor is how many grid columns wide the control is.
    ''' </summary>
    Public Class MyForm
        Inherits Form
    End Class

    Public Class MyTextBox
        Inherits TextBox
        Public Property PosizioneRiga As Integer
        Public Property PosizioneColonna As Integer
        Public Property DataField As String = ""

        Public Sub New(ByVal Colonne As Integer)
            Width = Colonne * ConfigurazioniSoftware.Constants.Screen.LarghezzaColonna
        End Sub

        Public Sub Definisci_MaxLenght(ByVal Lunghezza As Integer)
            MaxLength = Lunghezza
        End Sub
    End Class

    Public Class MyNumericBox
        Inherits TextBox
        Public Property DataField As String = ""
    End Class

    Public Class MyLabel
        Inherits Label
        Public Property IndiceDescrizione As Integer
        Public Property PosizioneRiga As Integer
        Public Property PosizioneColonna As Integer
        Public ReadOnly Property BackgroundStyle As New DevComponents.DotNetBar.LabelStyle(Me)

        Public Sub New(ByVal Colonne As Integer)
            Width = Colonne * ConfigurazioniSoftware.Constants.Screen.LarghezzaColonna
            AutoSize = True
        End Sub
    End Class

    Public Class MyCheckBox
        Inherits CheckBox
        Public Property PosizioneRiga As Integer
        Public Property PosizioneColonna As Integer
        Public Property DataField As String = ""

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    Public Class MyButton
        Inherits Button
        Public Property IndiceDescrizione As Integer

        Public Sub New(ByVal Colonne As Integer)
            Width = Colonne * ConfigurazioniSoftware.Constants.Screen.LarghezzaColonna
        End Sub
    End Class

    Public Class MyRadioButton
        Inherits RadioButton
        Public Property IndiceDescrizione As Integer
        Public Property PosizioneRiga As Integer
        Public Property PosizioneColonna As Integer

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    Public Class MyPanel
        Inherits Panel
        Public Property PosizioneRiga As Integer
    End Class

    ''' <summary>
    ''' ToolTip is the area that shows the description of the button under the mouse.
    ''' </summary>
    Public Class MyToolBar
        Inherits ToolBar
        Public ReadOnly ToolTip As New Label With {.Width = 250 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo, .TextAlign = ContentAlignment.MiddleLeft}

        Public Sub New()
            Controls.Add(ToolTip)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim Pulsante As ToolBarButton = Buttons.Cast(Of ToolBarButton).FirstOrDefault(Function(b) b.Rectangle.Contains(e.Location))
            ToolTip.Text = If(Pulsante Is Nothing, "", Pulsante.ToolTipText)
        End Sub
    End Class

    Public Class MyToolBarButton
        Inherits ToolBarButton
        Public Property IndiceDescrizione As Integer
    End Class

    ''' <summary>
    ''' A read-only list of records, one row selected at a time.
    ''' </summary>
    Public Class MyDataGrid
        Inherits DataGridView

        Public Sub New()
            Me.ReadOnly = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            MultiSelect = False
            RowHeadersVisible = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            AutoGenerateColumns = False
        End Sub
    End Class

    ''' <summary>
    ''' objActiveControl is the control that last took the focus, with its text as it was then.
    ''' </summary>
    Public Class MyObjDefinition
        Public Shared objActiveControl As New MyObjDefinition
        Public Oggetto As Control
        Public OldValue As String = ""
    End Class

End Namespace
