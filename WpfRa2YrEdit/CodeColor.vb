' Colors code in a TextBlock through TextEffects: Color passes its text and three brushes to the
' inherited ColorInternal, while the overrides clear or add effects on that same block.
Imports Cynera.Ra2CodeAnalysis
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary> 
''' 用文本效果对TextBlock中的代码进行着色。
''' </summary>
Public Class CodeColor 
    Inherits CodeColorBase(Of SolidColorBrush)
    Private txb As TextBlock

    Sub New(tb As TextBlock)
        txb = tb
    End Sub
    Protected Overloads Overrides Sub ClearEffects()
        txb.TextEffects.Clear()
    End Sub
    Sub Color()
        ColorInternal(txb.Text, Brushes.Blue, Brushes.DodgerBlue, Brushes.ForestGreen)
    
    End Sub
    Protected Overloads Overrides Sub SetColor(Color As SolidColorBrush, Index As Integer, Length As Integer)
        ' An empty MatrixTransform leaves glyphs in place, so only the brush changes.
        txb.TextEffects.Add(New TextEffect(New System.Windows.Media.MatrixTransform, Color, Nothing, Index, Length))
    End Sub
End Class
