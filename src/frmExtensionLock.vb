' Dialog that lets the user edit a proposed attachment name while the extension stays fixed. The
' caller sets Filename and OriginalFilename before showing it, because Load splits Filename into
' an editable stem and a read-only extension. Every edit then rebuilds Filename as the stem plus
' that extension, and the caller reads Filename after the form closes.
Imports System.IO
Imports ElnetoShared

Public Class frmExtensionLock

    Private m_Filename As String
    ''' <summary>
    ''' Extension captured at load time and appended to every rebuilt name, so the user cannot
    ''' change it.
    ''' </summary>
    Private m_Ext As String
    Private m_OriginalFilename As String

#Region "Properties"

    Public Property Filename() As String
        Get
            Return m_Filename
        End Get
        Set(ByVal value As String)
            m_Filename = value
        End Set
    End Property
    Public Property OriginalFilename() As String
        Get
            Return m_OriginalFilename
        End Get
        Set(ByVal value As String)
            m_OriginalFilename = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    Private Sub cmdOk_Click(sender As System.Object, e As System.EventArgs) Handles cmdOk.Click
        Me.Filename = Me.txtFilename.Text & m_Ext
        Me.Close()
    End Sub

    Private Sub ExtensionLock_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)

        Me.lblOriginalFilename.Text = m_OriginalFilename
        Me.lblNewFilename.Text = m_Filename

        ' For "report.final.pdf" this gives ".pdf", leaving "report.final" editable.
        m_Ext = Path.GetExtension(Me.m_Filename)
        Me.txtExt.Text = Me.m_Ext
        Me.txtFilename.Text = Path.GetFileNameWithoutExtension(Me.m_Filename)
        Me.txtFilename.Select(0, Me.txtFilename.Text.Length)
    End Sub

    Private Sub txtFilename_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtFilename.TextChanged
        Me.lblNewFilename.Text = Me.txtFilename.Text & m_Ext
        Me.Filename = Me.txtFilename.Text & m_Ext
    End Sub

    Private Sub txtFilename_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilename.KeyPress
        If e.KeyChar = Chr(13) Then
            ' Handle the Enter key exactly like the OK button
            Me.Filename = Me.txtFilename.Text & m_Ext
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the extension box and its label pinned to the right edge and stretches the name box to
    ''' fill the space left of them.
    ''' </summary>
    Private Sub frmExtensionLock_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        Dim loc As Point = Me.txtExt.Location
        Dim locLabel As Point = Me.lblExtensions.Location
        loc.X = Me.Width - Me.txtExt.Width - Me.txtFilename.Location.X - 16
        locLabel.X = loc.X
        Me.txtExt.Location = loc
        Me.lblExtensions.Location = locLabel
        Me.txtFilename.Width = loc.X - Me.txtFilename.Location.X - 8
    End Sub


#End Region

End Class
