Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.IO
Imports System.Xml
Imports System.Windows.Markup

Public Class RichEdit
    Inherits RichTextBox

    ''' <summary>
    ''' Set expects XAML markup for a FlowDocument. Get returns plain text, so formatting is not
    ''' kept.
    ''' </summary>
    Public Shadows Property Text As String
        Set(ByVal value As String)
            Dim sr As New StringReader(value)
            Dim xw As XmlReader = XmlReader.Create(sr)
            Me.Document = XamlReader.Load(xw)
        End Set
        Get
            Return New TextRange(Document.ContentStart, Document.ContentEnd).Text
        End Get
    End Property
    Public Overloads Sub Clear()
        Document.Blocks.Clear()
    End Sub
End Class
