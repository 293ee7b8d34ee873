' Stand-in for Microsoft.VisualBasic.PowerPacks (not to be had here): a container control that
' draws its line shapes, with the members that the form designer sets.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.PowerPacks
    Public MustInherit Class Shape
        Public Property Name As String
        Friend MustOverride Sub Draw(g As Graphics)
        Friend MustOverride Sub Scale(factor As SizeF)
    End Class

    Public Class LineShape
        Inherits Shape
        Public Property X1 As Integer
        Public Property Y1 As Integer
        Public Property X2 As Integer
        Public Property Y2 As Integer
        Friend Overrides Sub Draw(g As Graphics)
            g.DrawLine(SystemPens.WindowText, X1, Y1, X2, Y2)
        End Sub
        Friend Overrides Sub Scale(factor As SizeF)
            X1 = CInt(X1 * factor.Width)
            X2 = CInt(X2 * factor.Width)
            Y1 = CInt(Y1 * factor.Height)
            Y2 = CInt(Y2 * factor.Height)
        End Sub
    End Class

    Public Class ShapeContainer
        Inherits Control
        Public ReadOnly Property Shapes As New List(Of Shape)
        ' The shapes scale as the container does when the form scales.
        Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
            Dim before As Size = Size
            MyBase.ScaleControl(factor, specified)
            For Each s As Shape In Shapes
                s.Scale(New SizeF(CSng(Width / before.Width), CSng(Height / before.Height)))
            Next
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each s As Shape In Shapes
                s.Draw(e.Graphics)
            Next
        End Sub
    End Class
End Namespace
