' Stand-in for CKRCOMCONTROL.CkrGrpPanel of the company's control library: a group box whose
' children stack one below another.
Imports System.Windows.Markup

Namespace CKRCOMCONTROL

    <ContentProperty("Children")>
    Public Class CkrGrpPanel
        Inherits GroupBox

        Private ReadOnly m_pnlChildren As New StackPanel

        Public Sub New()
            Content = m_pnlChildren
        End Sub

        Public ReadOnly Property Children As UIElementCollection
            Get
                Return m_pnlChildren.Children
            End Get
        End Property

    End Class

End Namespace
