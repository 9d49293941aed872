Option Explicit On

''' <summary>
''' Whether the client is disabled: JoinNow.mdlIsDisabled.IsDisabled (no environment of the user
''' is enabled and has a server location; the machine's settings are copied to the user first).
''' </summary>
Public NotInheritable Class mdlIsDisabled

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property IsDisabled() As Boolean
        Get
            Return JoinNow.mdlIsDisabled.IsDisabled
        End Get
    End Property

End Class
