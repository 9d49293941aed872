' A Windows Forms dialog that holds the state of a stepped save wizard: the files and their
' metadata, mail attachments, XML metadata and templates, selected book keys, which host it runs
' in, and a history of visited steps. The constructor builds and sizes the controls, applies
' custom names, marks the components as initialized, loads environments, clears the step history
' and focuses the Next button. Dispose releases the designer container and then the base form.
Option Explicit On

Imports System.Xml

Partial Public Class frmSaveFile
    Inherits System.Windows.Forms.Form

    Public Result As Integer
    Public ShowDropDown As Boolean
    ''' <summary>
    ''' These public host flags start False, so a caller must set the relevant one before the form
    ''' is shown.
    ''' </summary>
    Public ActiveInOfficeLink As Boolean = False
    Public ActiveInGroupwise As Boolean = False
    Public ActiveInOutlook As Boolean = False
    Public ActiveInShellIntegration As Boolean = False

    Private m_FilesAndMetaData(,) As String '2 kolommen, 1e kolom = filenaam, 2e kolom=metadata
    Private m_MailAttachments As String
    Private m_bShowDeleteCheckBox As Boolean
    Private m_iVisibleStep As Integer
    Private m_iTotalSteps As Integer
    Private m_XmlMetaData As XmlDocument
    Private m_bMustMerge As Boolean
    Private m_bInCheckChanged As Boolean
    ''' <summary>
    ''' These start as String.Empty rather than Nothing, so length checks and comparisons need no
    ''' null test.
    ''' </summary>
    Private m_sXMLTemplates As String = String.Empty
    Private m_sXMLTemplatesBookKey As String = String.Empty
    Private m_sDocumentId As String
    Private m_bMustStartCharacterSearch As Boolean = True

    Private m_sExtension As String
    Private TableLoadThread As System.Threading.Thread
    Private m_nSelectedNode As System.Windows.Forms.TreeNode
    Private aReadOnlyContainers As New ArrayList()
    Private m_bComponentsInitialized As Boolean = False
    Private m_sDefOutlookDocBook As String = String.Empty
    Private m_iClientHwnd As Integer
    Private m_sDefaultTemplate As String = String.Empty
    Public Event DoLogin As DoLoginEventHandler
    Public Event StartLoginInBackGround As StartLoginInBackGroundEventHandler
    Public SingleFileName As String = String.Empty
    ''' <summary>
    ''' Created along with the form, so it is never Nothing at the start and items can be added
    ''' without a check.
    ''' </summary>
    Private m_htBookItemTypes As Hashtable = New Hashtable
    Private m_bSkipMerge As Boolean
    ''' <summary>
    ''' Starts at 1, so the scale factor is neutral until something changes it.
    ''' </summary>
    Private m_dScale As Double = 1

    Friend WithEvents rdbCompleteMsg As System.Windows.Forms.RadioButton
    Friend WithEvents chkAttachments As System.Windows.Forms.CheckedListBox
    Friend WithEvents rdbAttachments As System.Windows.Forms.RadioButton
    Friend WithEvents lblSaveComponents As System.Windows.Forms.Label
    Private m_htUseStrictFilterCondition As Hashtable = New Hashtable
    Private m_bTreeNodeImageLoaded As Boolean = False
    Private m_oEnvironment As clsEnvironment
    Private m_bShowFolderBooks As Boolean = True
    Private m_sBookKeyFromContentTemplate As String
    Private m_sSelectedFolderBookKey As String = String.Empty
    Private m_sSelectedDocumentBookKey As String = String.Empty
    Private m_sSelectedBookPathToRemember As String = String.Empty
    ''' <summary>
    ''' Step identifiers. The values skip from 4 to 13, so the next or previous step cannot be found
    ''' by adding or subtracting one.
    ''' </summary>
    Private Const STEP_TYPE As Integer = 1
    Private Const STEP_BOOK As Integer = 2
    Private Const STEP_ITEMDATA As Integer = 3
    Private Const STEP_NEWMERGE As Integer = 4
    Private Const STEP_FILTER As Integer = 13
    Private Const STEP_SELECTLINKEDDOCUMENTITEM As Integer = 14 ' choose created item from linked document for merge
    Private Const STEP_SELECTMERGE As Integer = 15 ' where to save result?
    ''' <summary>
    ''' Starts at 0, which matches none of the step constants, so it also means that no step has
    ''' been recorded yet.
    ''' </summary>
    Private m_iPrevStep As Integer = 0
    Private m_htAttachedFiles As Hashtable

    Private m_saCompleteGroupWiseFile(,) As String

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlWizard As System.Windows.Forms.Panel
    Friend WithEvents btnComputer As System.Windows.Forms.Button
    Friend WithEvents lblStep11 As System.Windows.Forms.Label
    Friend WithEvents lblOpenIntro As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnPrev As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlStep1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlTitle As System.Windows.Forms.Panel
    Friend WithEvents lblReLogon As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents llblRelogin As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlMerge1 As System.Windows.Forms.Panel
    Friend WithEvents lblMergeIntro As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' Because this is a Stack, the most recently pushed step is the first one popped back out.
    ''' </summary>
    Private m_alStepHistory As Stack
    Private m_dtFileProfileTable As DataTable
    Private m_bFileDescriptionMandatory As Boolean

    Public Sub New()
        InitializeComponent()
        mdlFormsGlobal.SetWindowSize(Me)
        PictureBox2.BringToFront()
        mdlWordList.ReplaceCustomNames(Me)
        ' This is set only after the controls have been created, sized and renamed, so code that
        ' checks it sees a fully built form.
        m_bComponentsInitialized = True
        lblUser.Text = ""
        LoadEnvironments()
        ' The history is cleared so the wizard always starts with no earlier steps to return to.
        StepHistory.Clear()
        btnNext.Select()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose, not from finalization. It is also
        ' skipped when the designer never created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
