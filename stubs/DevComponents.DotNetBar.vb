' Stand-in for DevComponents.DotNetBar, which no package registry serves: only the members that
' the suite's labels call, doing their work on a plain Windows Forms label.
Namespace Global.DevComponents.DotNetBar

    Public Enum eStyleBorderType
        None
        Solid
    End Enum

    Public Enum eStyleTextAlignment
        Near
        Center
    End Enum

    ''' <summary>
    ''' The border and text alignment of a label, set on the label itself.
    ''' </summary>
    Public Class LabelStyle
        Private ReadOnly Etichetta As Label

        Public Sub New(ByVal Etichetta As Label)
            Me.Etichetta = Etichetta
        End Sub

        Public WriteOnly Property Border() As eStyleBorderType
            Set(ByVal Value As eStyleBorderType)
                Etichetta.BorderStyle = If(Value = eStyleBorderType.Solid, BorderStyle.FixedSingle, BorderStyle.None)
            End Set
        End Property

        Public WriteOnly Property TextAlignment() As eStyleTextAlignment
            Set(ByVal Value As eStyleTextAlignment)
                Etichetta.TextAlign = If(Value = eStyleTextAlignment.Center, ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft)
            End Set
        End Property
    End Class

End Namespace
