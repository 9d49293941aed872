''' <summary>
''' Panel whose mouse-wheel handling can be switched off: while SuppressScroll is True, wheel input
''' skips the base handler, so the panel neither scrolls from the wheel nor raises its MouseWheel
''' event.
''' </summary>
Public Class MyPanel
    Inherits System.Windows.Forms.Panel

    Private m_bSuppressScroll As Boolean

    Public Property SuppressScroll() As Boolean
        Get
            Return m_bSuppressScroll
        End Get
        Set(ByVal value As Boolean)
            m_bSuppressScroll = value
        End Set
    End Property

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not m_bSuppressScroll Then
            MyBase.OnMouseWheel(e)
        End If
    End Sub

End Class
