Partial Public Class ExcelAddin

    ''' <summary>
    ''' Adds (True) or removes (False) the handlers of Excel's before-save and before-close
    ''' events; a handler is added once however often this is called.
    ''' </summary>
    Private Sub AddRemoveEventHandlers(ByVal bAdd As Boolean)
        If bAdd = m_bEventsAdded Then Return
        If bAdd Then
            AddHandler m_App.WorkbookBeforeSave, AddressOf m_App_WorkbookBeforeSave
            AddHandler m_App.WorkbookBeforeClose, AddressOf m_App_WorkbookBeforeClose
        Else
            RemoveHandler m_App.WorkbookBeforeSave, AddressOf m_App_WorkbookBeforeSave
            RemoveHandler m_App.WorkbookBeforeClose, AddressOf m_App_WorkbookBeforeClose
        End If
        m_bEventsAdded = bAdd
    End Sub
End Class
