' Shows a two-button prompt whose chosen answer is read back through the result property. Load
' sets the answer to No, centers the form, loads the language strings for the m_section section
' into m_langStrings, and fills both labels and both buttons from them. It then brings the window
' to the foreground. Each button click stores its answer and closes the form.
Option Strict Off
Option Explicit On

Imports ElnetoShared
Friend Class frmYesNo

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
    Private Sub frmYesNo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Starting at No means that closing the window any way other than cmdYes reports No.
        m_result = MsgBoxResult.No

        YSUtil_CenterForm(Me)

        ' m_langStrings must be filled here before SetControlsWithLocalStrings reads entries from
        ' it.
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
        Label1.Text = YSUtil_GetHelpForControl(m_langStrings, 7)
        Label2.Text = YSUtil_GetHelpForControl(m_langStrings, 8)

        cmdYes.Text = YSUtil_GetHelpForControl(m_langStrings, 9)
        cmdNo.Text = YSUtil_GetHelpForControl(m_langStrings, 10)

    End Sub
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
End Class
