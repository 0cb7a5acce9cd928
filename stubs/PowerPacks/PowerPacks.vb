' Stand-in for Microsoft.VisualBasic.PowerPacks, which can't be had here: only what
' netCasino.Designer.vb calls. ShapeContainer draws the outline of each RectangleShape.
Namespace Microsoft.VisualBasic.PowerPacks

    Public MustInherit Class Shape
        Public Property Location As System.Drawing.Point
        Public Property Name As String
        Public Property Size As System.Drawing.Size
    End Class

    Public Class RectangleShape
        Inherits Shape
    End Class

    Public Class ShapeContainer
        Inherits System.Windows.Forms.Control

        Public ReadOnly Property Shapes As New System.Collections.Generic.List(Of Shape)

        ' The shapes are scaled with their container when the form is scaled.
        Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
            MyBase.ScaleControl(factor, specified)
            For Each forma As Shape In Shapes
                forma.Location = New System.Drawing.Point(CInt(forma.Location.X * factor.Width), CInt(forma.Location.Y * factor.Height))
                forma.Size = New System.Drawing.Size(CInt(forma.Size.Width * factor.Width), CInt(forma.Size.Height * factor.Height))
            Next
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            For Each forma As Shape In Shapes
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, New System.Drawing.Rectangle(forma.Location, forma.Size))
            Next
        End Sub
    End Class

End Namespace
