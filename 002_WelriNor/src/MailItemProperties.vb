''' <summary>
''' Carries a mail item's subject, last-modified date and sent-mail count as read/write properties
''' over private fields. Setters store values as given, with no checks, so a Nothing subject or a
''' negative count passes through unchanged.
''' </summary>
Friend Class MailItemProperties
    Public Property Subject() As String
        Get
            Return m_sSubject
        End Get
        Set(value As String)
            m_sSubject = value
        End Set
    End Property
    Public Property LastModifiedDateTime() As Date
        Get
            Return m_dtLastModifiedDateTime
        End Get
        Set(value As Date)
            m_dtLastModifiedDateTime = value
        End Set
    End Property
    Public Property SentMailCount() As Integer
        Get
            Return m_iSentMailCount
        End Get
        Set(value As Integer)
            m_iSentMailCount = value
        End Set
    End Property

    Private m_sSubject As String
    Private m_dtLastModifiedDateTime As Date
    Private m_iSentMailCount As Integer
End Class
