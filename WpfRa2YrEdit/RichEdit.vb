Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.IO
Imports System.Xml
Imports System.Windows.Markup

Public Class RichEdit
    Inherits RichTextBox

    ''' <summary>
    ''' Set and Get both take plain text, so formatting is not kept.
    ''' </summary>
    Public Shadows Property Text As String
        Set(ByVal value As String)
            Dim tr As New TextRange(Document.ContentStart, Document.ContentEnd)
            tr.Text = value
        End Set
        Get
            Return New TextRange(Document.ContentStart, Document.ContentEnd).Text
        End Get
    End Property
    Public Overloads Sub Clear()
        Document.Blocks.Clear()
    End Sub
End Class
