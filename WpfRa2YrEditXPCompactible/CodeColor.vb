' Highlights the text of one TextBlock by turning colored spans into TextEffects on that block.
Imports System.Windows.Media
Imports System.Windows.Controls

Public Class CodeColor
    Inherits WpfRa2YrEditXPCompactible.CodeColorBase(Of SolidColorBrush)

    Dim txb As TextBlock

    Public Sub New(tb As TextBlock)
        txb = tb
    End Sub

    Protected Overrides Sub ClearEffects()
        txb.TextEffects.Clear()
    End Sub

    Public Sub Color()
        ColorInternal(txb.Text, Brushes.Blue, Brushes.DodgerBlue, Brushes.ForestGreen)
    End Sub

    Protected Overrides Sub SetColor(Color As SolidColorBrush, Index As Integer, Length As Integer)
        ' An identity MatrixTransform leaves glyphs in place, so the effect only swaps the
        ' foreground brush for Length characters starting at Index.
        txb.TextEffects.Add(New TextEffect(New MatrixTransform(), Color, Nothing, Index, Length))
    End Sub
End Class
