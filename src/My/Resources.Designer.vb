Option Strict On
Option Explicit On


Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PelvaVel.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property MsgUploadSuccessforScripts() As String
            Get
                Return ResourceManager.GetString("MsgUploadSuccessforScripts")
            End Get
        End Property

        Friend ReadOnly Property MsgUploadSuccessforScriptsButSomeErrors() As String
            Get
                Return ResourceManager.GetString("MsgUploadSuccessforScriptsButSomeErrors")
            End Get
        End Property
    End Module
End Namespace
