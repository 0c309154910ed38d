' A label that keeps a fixed size and draws its text as a path, shortening the middle with an
' ellipsis when the text doesn't fit.
Imports System.ComponentModel
Imports Microsoft.VisualBasic

Class PathLabel
    Inherits Label

    Public Sub New()
        MyBase.New()
    End Sub

    <Browsable(False)>
    Public Overrides Property AutoSize As Boolean
        Get
            AutoSize = MyBase.AutoSize
        End Get
        Set(value As Boolean)
            ' Whatever value is assigned, AutoSize is forced off, so the label never grows to fit
            ' long text.
            MyBase.AutoSize = False
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' PathEllipsis keeps the start and the end of the text and puts the ellipsis in the
        ' middle.
        Dim textFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis
        ' The base OnPaint is not called, so only this call draws the text.
        TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, textFormatFlags)
    End Sub

End Class
