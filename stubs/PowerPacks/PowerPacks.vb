' Stand-in for Microsoft.VisualBasic.PowerPacks, which no package registry serves: only the
' members that Diagnostics.designer.vb calls. The container draws its line shapes.
Namespace Microsoft.VisualBasic.PowerPacks

    Public MustInherit Class Shape
        Public Property Name As String
    End Class

    Public Class LineShape
        Inherits Shape
        Public Property X1 As Integer
        Public Property Y1 As Integer
        Public Property X2 As Integer
        Public Property Y2 As Integer
    End Class

    Public Class ShapeContainer
        Inherits Control

        Public ReadOnly Property Shapes As New List(Of Shape)

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each line In Shapes.OfType(Of LineShape)()
                e.Graphics.DrawLine(System.Drawing.Pens.Black, line.X1, line.Y1, line.X2, line.Y2)
            Next
        End Sub
    End Class

End Namespace
