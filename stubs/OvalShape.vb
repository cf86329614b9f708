' Stand-in for Microsoft.VisualBasic.PowerPacks.OvalShape (PowerPacks is not to be had here):
' a plain control that shows a filled oval in its BackColor.
Namespace Microsoft.VisualBasic.PowerPacks

    Public Class OvalShape
        Inherits Control

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            e.Graphics.Clear(If(Parent Is Nothing, SystemColors.Control, Parent.BackColor))
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Using brush As New SolidBrush(BackColor)
                e.Graphics.FillEllipse(brush, 0, 0, Width - 1, Height - 1)
            End Using
        End Sub

    End Class

End Namespace
