''' <summary>
''' What the engine and Outlook do around the add-in: an Outlook stand-in with an active explorer, the
''' stand-in engine and the add-in, created and started as the engine does. Each test starts from
''' cleared settings and its own log file.
''' </summary>
Public MustInherit Class Scene
    Implements IDisposable

    Protected Const AppTitle As String = "Elneto Software"
    Protected ReadOnly OlApp As New Microsoft.Office.Interop.Outlook.Application
    Protected ReadOnly Explorer As New Explorer(OlApp)
    Protected ReadOnly Engine As New CEngineStandIn(OlApp)
    Protected ReadOnly AddIn As IModuleAPI = New CRenameAttachments
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar

    Protected Sub New()
        Try
            DeleteSetting(AppTitle)
        Catch ex As ArgumentException
            ' Nothing was saved yet.
        End Try
        Directory.CreateDirectory(Folder)
        SaveSetting(AppTitle, "ElnetoSoftware", "LogFilePathName", Folder & "log.txt")
        Explorer.Activate()
        AddIn.YSStartup(Engine)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Protected Sub Setting(ByVal name As String, ByVal value As String)
        SaveSetting(AppTitle, "RenameAttachments", name, value)
    End Sub

    ''' <summary>A received mail with one attachment for each name, each holding its name as content.</summary>
    Protected Function NewMail(ByVal subject As String, ByVal ParamArray names As String()) As MailItem
        Dim mail As New MailItem With {.Subject = subject, .ReceivedTime = #3/5/2024 2:07:00 PM#, .SentOn = #3/5/2024 2:06:00 PM#}
        For Each name As String In names
            File.WriteAllText(Folder & name, name)
            mail.Attachments.Add(Folder & name)
        Next
        Return mail
    End Function

    Protected Function NamesOf(ByVal mail As MailItem) As String()
        Return mail.Attachments.Cast(Of Attachment).Select(Function(a) a.FileName).OrderBy(Function(n) n).ToArray()
    End Function

    Protected Function ContentOf(ByVal attachment As Attachment) As String
        attachment.SaveAsFile(Folder & "content")
        Return File.ReadAllText(Folder & "content")
    End Function

    ''' <summary>
    ''' Runs action while a user answers each modal box it opens: answer gets the box and closes it.
    ''' Returns the titles of the boxes answered.
    ''' </summary>
    Protected Function Answering(ByVal answer As Action(Of Form), ByVal action As Action) As List(Of String)
        Dim titles As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                                           If box.Modal AndAlso box.Visible AndAlso answered.Add(box) Then
                                               titles.Add(box.Text)
                                               answer(box)
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return titles
    End Function

    ''' <summary>Types text into the box's text field, then presses its OK button.</summary>
    Protected Shared Function Typing(ByVal text As String) As Action(Of Form)
        Return Sub(box)
                   box.Controls.OfType(Of TextBox).First().Text = text
                   box.DialogResult = DialogResult.OK
               End Sub
    End Function

    Protected Shared ReadOnly Cancelling As Action(Of Form) = Sub(box) box.DialogResult = DialogResult.Cancel
    Protected Shared ReadOnly PressingOk As Action(Of Form) = Sub(box) box.DialogResult = DialogResult.OK
End Class
