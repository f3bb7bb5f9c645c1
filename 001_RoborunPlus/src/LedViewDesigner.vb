' Paints a dashed ControlDark border around the whole control while it is shown on a design
' surface, so the transparent LedView that names this designer keeps visible bounds.
Imports System.Windows.Forms.Design

Public Class LedViewDesigner
    Inherits ControlDesigner

    Protected Overrides Sub OnPaintAdornments(ByVal pe As PaintEventArgs)
        MyBase.OnPaintAdornments(pe)

        Dim g As Graphics = pe.Graphics
        Dim ctrl As Control = DirectCast(Me.Component, Control)
        If ctrl Is Nothing Then Return
        Dim rc As New Rectangle(0, 0, ctrl.Width, ctrl.Height)
        ControlPaint.DrawBorder(g, rc, SystemColors.ControlDark, ButtonBorderStyle.Dashed)
    End Sub

End Class
