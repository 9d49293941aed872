Option Explicit On

Partial Public Class OutlookAddIn

    ''' <summary>
    ''' Listens to Outlook's inspectors once, so that every mail opened from now on gets its
    ''' Send &amp; Save and Attach buttons (m_Inspectors_NewInspector).
    ''' </summary>
    Private Sub AddInspectorEvent()
        If Not m_bInspectorEventAttached Then
            m_Inspectors = Me.m_Application.Inspectors
            m_bInspectorEventAttached = True
        End If
    End Sub

End Class
