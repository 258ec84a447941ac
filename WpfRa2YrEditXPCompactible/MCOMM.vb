''' <summary>
''' Passes requests and output between parts of the program through module-level events. Most public
''' Subs only raise their matching event, and a raise with no handler attached does nothing.
''' DbgOutSplit cuts the text at the separator, drops empty pieces and raises EDbgOut once per
''' piece, so "a" &amp; vbNewLine &amp; vbNewLine &amp; "b" gives two lines, both labelled "信息".
''' GotiniText first reports the text's length through DbgOut and only then raises EGotiniText, so
''' an EDbgOut handler sees that length before the text is delivered. The public fields (current
''' tab, project path, check state, scroll lock) are shared state that any caller may read or
''' change.
''' </summary>
Public Module MCOMM
    Public curtab As Integer
    Public w1startpt As System.Windows.Rect

    Enum Ra2TextTab
        Rules
        Art
        Ai
        Ra2
    End Enum

    Public Event EDbgOut(ByVal text As String, ByVal lefttext As String)
    Public Event EDbgEnd()
    Public Event EGotoLine(ByVal line As Int32, ByVal tb As String)
    Public Event EDbgCls()
    Public Event ELoadProj(ByVal path As String)
    Public Event ERemoteCtab(ByVal index As Ra2TextTab)
    Public Event EGetiniText(ByVal index As Ra2TextTab)
    Public Event EGotiniText(ByVal TextGet As String)

    Public Sub DbgEnd()
        RaiseEvent EDbgEnd()
    End Sub

    Public Sub GotoLine(ByVal line As Int32, ByVal tb As String)
        RaiseEvent EGotoLine(line, tb)
    End Sub

    Public Sub DbgOut(ByVal text As String, Optional ByVal lefttext As String = "信息")
        RaiseEvent EDbgOut(text, lefttext)
    End Sub

    Public Sub DbgOutSplit(ByVal text As String, Optional ByVal splitstr As String = vbNewLine, Optional ByVal lefttext As String = "信息")
        Dim arr As String() = text.Split(New String() {splitstr}, StringSplitOptions.RemoveEmptyEntries) '分割


        For Each i As String In arr
            RaiseEvent EDbgOut(i, lefttext)
        Next

    End Sub

    Public Sub DbgClear()
        RaiseEvent EDbgCls()
    End Sub

    Public Sub LoadProj(ByVal path As String)
        RaiseEvent ELoadProj(path)
    End Sub

    Public Sub RemoteCtab(ByVal index As Ra2TextTab)
        RaiseEvent ERemoteCtab(index)
    End Sub

    Public Sub GetiniText(ByVal index As Ra2TextTab)
        RaiseEvent EGetiniText(index)
    End Sub

    Public Sub GotiniText(ByVal TextGet As String)
        MCOMM.DbgOut(TextGet.Length.ToString) '测试用！

        RaiseEvent EGotiniText(TextGet)
    End Sub


    Public currentproj As String = ""
    Public Const chkstate_rules As String = "TRu"
    Public Const chkstate_ai As String = "Tai"
    Public chkstate As String = ""
    Public ScrollLock As Boolean = False
    Public Event EDingIns(ByVal ding As Boolean)

    Public Sub DingIns(ByVal ding As Boolean)
        RaiseEvent EDingIns(ding)
    End Sub

End Module
