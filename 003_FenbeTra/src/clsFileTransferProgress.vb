' Shows a small progress window in the bottom-right corner of the primary screen, fading it in and
' out and updating its bar and status label. Each public method re-invokes itself on the form's
' own thread when called from another, so a background worker can drive it directly. The expected
' order is FadeIn, then any number of SetProgress calls, then FadeOut.
Option Explicit On

Public Class clsFileTransferProgress
	Inherits System.Windows.Forms.Form

    Private Enum FadeMode
        FadeIn = 0
        FadeOut = 1
    End Enum
    Public Delegate Sub SubNoParameters()
    ''' <summary>
    ''' Opacity change per loop pass: fading from 0 to 1 takes five passes, about 175 ms at 35 ms
    ''' each.
    ''' </summary>
    Private Const FADESTEP As Double = 0.2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ReplaceCustomNames(Me)

    End Sub

    Public Sub FadeIn()
        ' Invoke runs this same method on the UI thread and waits; Exit Sub stops the calling
        ' thread from touching the controls itself.
        If Me.InvokeRequired Then
            Dim d As New SubNoParameters(AddressOf FadeIn)
            Me.Invoke(d)
            Exit Sub
        End If
        ' Example: a screen 1920 wide and a form 300 wide give Left = 1920 - 300 - 5 = 1615.
        Me.Left = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width - 5
        Me.Top = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Bottom - Me.Height - 30
        lblPct.Text = "0%"
        lblStatus.Text = LoadString("init")

        If System.Environment.OSVersion.Platform = PlatformID.Win32NT And _
          System.Environment.OSVersion.Version.Major >= 5 Then
            ' Windows 2000 (5.0) or higher

            ' Just fade the object in
            Me.Opacity = 0
            Me.Visible = True
            Do While Me.Opacity < 1
                Me.Opacity = Me.Opacity + FADESTEP
                System.Threading.Thread.Sleep(35)
                ' The thread sleeps between steps, so DoEvents lets the form repaint at each new
                ' opacity.
                System.Windows.Forms.Application.DoEvents()
            Loop
        Else
            ' Operating system does not support Opacity
            Me.Opacity = 1
            Me.Visible = True
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Sub FadeOut()
        If Me.InvokeRequired Then
            Dim d As New SubNoParameters(AddressOf FadeOut)
            Me.Invoke(d)
            Exit Sub
        End If
        If System.Environment.OSVersion.Platform = PlatformID.Win32NT And _
          System.Environment.OSVersion.Version.Major >= 5 Then
            Me.Opacity = 1
            Do While Me.Opacity > 0
                Me.Opacity = Me.Opacity - FADESTEP
                System.Threading.Thread.Sleep(25)
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
        ' Reached on both branches, so the window is hidden even when no fade runs.
        Me.Visible = False
    End Sub

    Public Delegate Sub SetProgressDelegate(ByVal iPct As Integer, ByVal sStringResId As String)
    ''' <summary>
    ''' Holds the last status id shown, so the label is reloaded only when the id changes.
    ''' </summary>
    Dim m_iLastStatusResId As Int32
    Public Sub SetProgress(ByVal iPct As Integer, ByVal sStringResId As String)
        If Me.InvokeRequired Then
            Dim d As New SetProgressDelegate(AddressOf SetProgress)
            Me.Invoke(d, iPct, sStringResId)
        Else
            ' A value the bar rejects raises an error here, which is skipped so the labels still
            ' update.
            On Error Resume Next
            ' Increment the progress bar without fading.
            If iPct > 100 Then
                iPct = 100
            End If
            Me.pgbFileTransfer.Value = iPct

            Me.lblPct.Text = iPct & "%"
            If m_iLastStatusResId <> sStringResId Then
                Me.lblStatus.Text = LoadString(sStringResId)
                m_iLastStatusResId = sStringResId
            End If
            Me.Refresh()
        End If
    End Sub

End Class
