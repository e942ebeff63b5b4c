Option Strict Off
Option Explicit On

Imports ElnetoShared
Friend Class frmYesNoBlankSubject

    Inherits System.Windows.Forms.Form

    Const m_section As String = "AttachForgetMeNot"

    Private m_result As MsgBoxResult
    'Used for multi-lingual support
    Private m_langStrings As Collection

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        m_result = MsgBoxResult.No
        Me.Close()
    End Sub
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        m_result = MsgBoxResult.Yes
        Me.Close()

    End Sub
    Private Sub frmYesNoBlankSubject_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' With No as the default, dismissing the form without pressing cmdYes yields No.
        m_result = MsgBoxResult.No

        YSUtil_CenterForm(Me)

        YSUtil_LoadLanguageStrings(m_langStrings, m_section)
        SetControlsWithLocalStrings()

        ' In some cases the form losts the focus, so 
        ' force it back to the form
        SetForegroundWindow(Me.Handle.ToInt32())
    End Sub
    Public ReadOnly Property result() As MsgBoxResult
        Get
            result = m_result
        End Get
    End Property

    Private Sub SetControlsWithLocalStrings()
        Me.lblBlankSubjectWarning.Text = YSUtil_GetHelpForControl(m_langStrings, 23)
        Me.lblSendAnyway.Text = YSUtil_GetHelpForControl(m_langStrings, 24)

        ' Entries 9 and 10 are the same ones frmYesNo uses for its buttons, so both prompts share
        ' the same button captions.
        cmdYes.Text = YSUtil_GetHelpForControl(m_langStrings, 9)
        cmdNo.Text = YSUtil_GetHelpForControl(m_langStrings, 10)

    End Sub
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
End Class
