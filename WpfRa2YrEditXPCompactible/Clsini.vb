' Reads and writes whole text files in an encoding chosen by code-page number. The path passed to
' the constructor goes into a shared property, so every instance sees whichever path was set last.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Text

''' <summary>
''' 配置文件操作类
''' </summary>
Public Class Clsini
    Inherits System.ComponentModel.Component
    Public Shared Property inipath As String
    Public initxt As String


    ''' <summary>
    ''' ini路径
    ''' </summary>
    ''' <param name="ini路径">ini路径</param>
    Sub New(ini路径 As String)
        ' Assigning the shared property means each later construction replaces the path for all
        ' instances.
        inipath = ini路径
    End Sub

    Public Sub New()
    End Sub

    Public Shared Function ReadAllText(filename As String, Optional Encoding As Integer = 0) As String
        Dim sr As StreamReader
        Dim content As String = ""
        ' Encoding 0 gives the system default code page. False turns off byte-order-mark
        ' detection, so the given code page is always used.
        sr = New StreamReader(filename, System.Text.Encoding.GetEncoding(Encoding), False)
        content = sr.ReadToEnd
        sr.Close()
        Return content
    End Function

    Public Shared Sub WriteAllText(str As String, filename As String, Optional Encoding As Integer = 0)
        ' False overwrites any existing file instead of appending.
        Dim sw As New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(Encoding))
        sw.Write(str)
        sw.Close()
    End Sub


End Class
