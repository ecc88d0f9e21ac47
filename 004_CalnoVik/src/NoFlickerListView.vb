''' <summary>
''' A ListView that double-buffers its painting to reduce flicker.
''' </summary>
Public Class NoFlickerListView
    Inherits System.Windows.Forms.ListView

    Public Sub New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
    End Sub

End Class
