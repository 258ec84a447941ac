Imports System.ComponentModel
Imports System.Text
Imports System.IO
Public Class Clsini: Inherits Component
    ''' <summary>
    ''' Shared, so every constructor call with a path replaces the path seen by all instances.
    ''' </summary>
    Shared Property inipath As String 'ini文件路径

    Public initxt As String 'ini里面的内容
    ''' <summary>
    ''' 初始化类
    ''' </summary>
    ''' <param name="ini路径"></param>
    Sub New(ini路径 As String)
        inipath = ini路径

    End Sub
    Sub New()

    End Sub

    ''' <summary>
    ''' 用某种编码读取一个文件的全部内容
    ''' </summary>
    ''' <param name="filename">文件名</param>
    ''' <param name="Encoding">编码的代码页，0=Encoding.Default, 936=Ansi(936)</param>
    ''' <returns></returns>
    Public Shared Function ReadAllText(filename As String, Optional Encoding As Integer = 0) As String
        ' Code page 0 gives the system default ANSI code page. False turns off byte order mark
        ' detection, so a BOM is decoded as text in the given code page.
        Dim sr As StreamReader = New StreamReader(filename, System.Text.Encoding.GetEncoding(Encoding), False)
        Dim nr As String = sr.ReadToEnd
        sr.Close()
        Return nr

    End Function

    ''' <summary>
    ''' 用某种编码保存一个文件
    ''' </summary>
    ''' <param name="str">要保存的字符串</param>
    ''' <param name="filename">文件名</param>
    ''' <param name="Encoding">编码的代码页，0=Encoding.Default, 936=Ansi(936)</param>
    Public Shared Sub WriteAllText(str As String, filename As String, Optional Encoding As Integer = 0) 'UTF8 65001
        ' False overwrites any existing file instead of appending to it.
        Dim sw As StreamWriter = New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(Encoding))
        sw.Write(str)
        sw.Close()
    End Sub

End Class
