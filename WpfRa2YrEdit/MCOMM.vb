''' <summary>
''' 模块间通信模块
''' </summary>
Public Module MCOMM
    Public currentproj As String = ""
    Public chkstate As String = ""
    Public Const chkstate_rules = "TRu"
    Public Const chkstate_ai = "Tai"
    Public ScrollLock As Boolean = False
    Public w1startpt As Windows.Rect
    Public Event EDbgOut(ByVal text As String, ByVal lefttext As String)
    Public Event EDbgEnd()
    Public Event EGotoLine(ByVal line As Integer, ByVal tb As String)
    Public Event EDbgCls()
    Public Event ELoadProj(ByVal path As String)
    Public Event ERemoteCtab(ByVal index As Ra2TextTab)
    Public Event EGetiniText(ByVal index As Ra2TextTab)
    Public Event EGotiniText(ByVal TextGet As String)
    Public curtab As Integer '从0开始。规则0,art1,ai2,ra2rule3
    Public Enum Ra2TextTab
        Rules = 0
        Art = 1
        Ai = 2
        Ra2 = 3
    End Enum
    Public Event EDingIns(ByVal ding As Boolean)
    ''' <summary>
    ''' Each public Sub here only raises its matching event, so the work is done by attached
    ''' handlers; with none attached a call does nothing.
    ''' </summary>
    Public Sub DbgEnd()
        RaiseEvent EDbgEnd()
    End Sub
    Public Sub GotoLine(ByVal line As Integer, ByVal tb As String)
        RaiseEvent EGotoLine(line, tb)
    End Sub
    Public Sub DbgOut(ByVal text As String, ByVal Optional lefttext As String = "信息")
        RaiseEvent EDbgOut(text, lefttext)
    End Sub
    Public Sub DbgOutSplit(ByVal text As String, Optional ByVal splitstr As String = vbCrLf, Optional ByVal lefttext As String = "信息")
        ' Splits on the whole splitstr, not its separate characters, and drops empty pieces, so
        ' "a" & vbCrLf & vbCrLf & "b" raises two EDbgOut events, "a" and "b"; empty text raises
        ' none.
        Dim a = text.Split(New String() {splitstr}, StringSplitOptions.RemoveEmptyEntries)
        For Each s In a
            RaiseEvent EDbgOut(s, lefttext)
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
        ' The text's length is logged with the default label before the text itself is passed on,
        ' so EDbgOut handlers see it first.
        DbgOut(TextGet.Length.ToString, )
        RaiseEvent EGotiniText(TextGet)
    End Sub
    Public Sub DingIns(ByVal ding As Boolean)
        RaiseEvent EDingIns(ding)
    End Sub
End Module
