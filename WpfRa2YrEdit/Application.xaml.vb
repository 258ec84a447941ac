' Gives the application class a read-only Info property that builds a new AssemblyInfo for the
' executing assembly each time it is read.
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Reflection
Imports System.Windows.Threading

Public Class Application
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly)
        End Get
    End Property

End Class
