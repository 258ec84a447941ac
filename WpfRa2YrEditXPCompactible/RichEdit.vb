' A RichTextBox that lets callers treat the whole document as plain text through Text, like a
' TextBox, and empty it with Clear.
Imports System.IO
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Xml

''' <summary>
''' 丰富的文本控件。用法与TextBox相似。
''' </summary>
Public Class RichEdit
    Inherits System.Windows.Controls.RichTextBox

    Public Overloads Property Text() As String
        Get
            Dim textRange As TextRange = New TextRange(Me.Document.ContentStart,
                                                       Me.Document.ContentEnd)
            ' WPF ends a document's text with a paragraph break, so reading after setting "abc"
            ' gives "abc" followed by a newline.
            Return textRange.Text
        End Get
        Set(ByVal value As String)
            ' The value is plain text, as the getter returns it.
            Dim textRange As TextRange = New TextRange(Me.Document.ContentStart,
                                                       Me.Document.ContentEnd)
            textRange.Text = value
        End Set
    End Property

    Public Sub Clear()
        ' Removing every block empties the document entirely, discarding all formatting as well as
        ' the text.
        Document.Blocks.Clear()
    End Sub

End Class
