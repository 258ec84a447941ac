''' <summary>
''' Runs delegates on pool threads through Task.Factory.StartNew and, except in RunContinue, blocks
''' the caller on Wait or Result until the work ends; GetResult needs a task that has not yet been
''' started.
''' </summary>
Module TaskXP

    Public Sub Run(proc As Action)
        Task.Factory.StartNew(proc).Wait()
    End Sub

    Public Sub RunContinue(proc As Action)
        Task.Factory.StartNew(proc)
    End Sub

    Public Function Run(Of T)(funct As Func(Of T)) As T
        Return Task.Factory.StartNew(Of T)(funct).Result
    End Function

    Public Function GetResult(Of T)(tsk As Task(Of T)) As T
        tsk.Start()
        Return tsk.Result
    End Function

    Public Sub Delay(Milsec As Integer)
        Task.Factory.StartNew(Sub() Threading.Thread.Sleep(Milsec)).Wait()
    End Sub

End Module
