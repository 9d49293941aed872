''' <summary>
''' A user control pairing a caption label with a text box. Setting Mandatory appends " *" to the
''' caption once, and turning it off leaves the star in place. MandatoryViolation is true when the
''' field is mandatory and the trimmed text is empty. Caption returns the label text with every
''' asterisk removed.
''' </summary>
Public Class FileDescription
    Inherits System.Windows.Forms.UserControl

    Public Function GetFileDescription() As String
        Return txtFileDescription.Text
    End Function

    Friend Property Mandatory() As Boolean
        Get
            Return m_bMandatory
        End Get
        Set(ByVal Value As Boolean)
            If Value And Not lblFileDescription.Text.EndsWith("*") Then lblFileDescription.Text += " *"
            m_bMandatory = Value
        End Set
    End Property

    Friend ReadOnly Property MandatoryViolation() As Boolean
        Get
            Return Mandatory AndAlso GetFileDescription.Trim = String.Empty
        End Get
    End Property

    Friend ReadOnly Property Caption() As String
        Get
            Return lblFileDescription.Text.Replace("*", String.Empty)
        End Get
    End Property

    Private m_bMandatory As Boolean
End Class
