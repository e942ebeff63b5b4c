''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Inherits Scene

    ''' <summary>
    ''' Builds the name that the shared renaming code would give the mail's first attachment under
    ''' the given format, without renaming anything, so each rule can be checked on its own.
    ''' </summary>
    Private Function NewName(ByVal mail As MailItem, ByVal format As String) As String
        Return RenameAttachmentsShared.FetchNewAttachmentName(mail, mail.Attachments(1), format)
    End Function

    <Fact>
    Public Sub ReceivedDateFollowsTheFormatAndFallsBackToSentOn()
        Dim mail As MailItem = NewMail("Dates", "a.pdf")
        ' The slash and colon in this format come out as hyphens in the expected name, so 14:07 on
        ' 5 March 2024 from NewMail gives "2024-03-05 14-07".
        Setting("RenameDateTimeFormat", "yyyy/MM/dd HH:mm")
        Assert.Equal("2024-03-05 14-07.pdf", NewName(mail, "<received date>"))
        ' The test expects this date to count as no received time, so the name falls back to
        ' SentOn, which NewMail sets one minute earlier.
        mail.ReceivedTime = #1/1/4501#
        ' The token is written in capitals here to show that token matching ignores case.
        Assert.Equal("2024-03-05 14-06.pdf", NewName(mail, "<RECEIVED DATE>"))
    End Sub

    <Fact>
    Public Sub SenderAddressOfAnExchangeSenderIsItsSmtpAddress()
        Dim mail As MailItem = NewMail("From", "a.pdf")
        ' An Exchange-type sender keeps a directory path in SenderEmailAddress, so the expected
        ' name takes the SMTP address from the mail's property store instead.
        mail.SenderEmailType = "EX"
        mail.SenderEmailAddress = "/o=Example/ou=Exchange/cn=Recipients/cn=ann"
        mail.PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x5D01001F", "ann@example.com")
        Assert.Equal("ann@example.com a.pdf", NewName(mail, "<sender address> <attachment name>"))
        ' With the sender address cleared, the token yields nothing, leaving only the separating
        ' space before the attachment name.
        mail.SenderEmailAddress = ""
        Assert.Equal(" a.pdf", NewName(mail, "<sender address> <attachment name>"))
    End Sub

    ''' <summary>
    ''' Up to three recipients are kept as written, and a fourth is replaced by "(and others)" after
    ''' the third.
    ''' </summary>
    <Theory>
    <InlineData("Ann", "Ann")>
    <InlineData("Ann; Bob", "Ann; Bob")>
    <InlineData("Ann; Bob; Cy", "Ann; Bob; Cy")>
    <InlineData("Ann; Bob; Cy; Di", "Ann; Bob; Cy (and others)")>
    Public Sub ToGivesUpToThreeRecipients(ByVal recipients As String, ByVal expected As String)
        Dim mail As MailItem = NewMail("To", "a.pdf")
        mail.To = recipients
        Assert.Equal(expected & ".pdf", NewName(mail, "<to>"))
    End Sub

    ''' <summary>
    ''' An empty subject, or one made only of dropped characters, gives the placeholder, and in "Re:
    ''' a/b" the colon and slash are removed.
    ''' </summary>
    <Theory>
    <InlineData("", "[no email subject]")>
    <InlineData("???", "[no email subject]")>
    <InlineData("Re: a/b", "Re ab")>
    Public Sub SubjectIsCleaned(ByVal subject As String, ByVal expected As String)
        Assert.Equal(expected & ".pdf", NewName(NewMail(subject, "a.pdf"), "<subject>"))
    End Sub

    <Fact>
    Public Sub LongSubjectIsCutTo249Characters()
        ' A 300-character subject is cut so that 249 characters remain before the extension.
        Assert.Equal(New String("s"c, 249) & ".pdf", NewName(NewMail(New String("s"c, 300), "a.pdf"), "<subject>"))
    End Sub

    <Fact>
    Public Sub IncrementCountsUpAcrossCalls()
        Dim mail As MailItem = NewMail("Count", "a.pdf")
        ' The counter starts at 1 and rises with each call on the same mail, whatever the token's
        ' case.
        Assert.Equal("a 1.pdf", NewName(mail, "<attachment name> <increment>"))
        Assert.Equal("a 2.pdf", NewName(mail, "<attachment name> <Increment>"))
        ' The stored value is the next number to use, so after handing out 1 and 2 it reads 3.
        Assert.Equal("3", GetSetting(AppTitle, "RenameAttachments", "RenameIncrement"))
    End Sub

    <Fact>
    Public Sub ExcludedCharactersAreReplacedOrDropped()
        Dim mail As MailItem = NewMail("a b-c", "d.pdf")
        ' Each listed character becomes the replacement character, and when the replacement is
        ' empty the characters are simply dropped.
        Setting("ExcludedCharacters", " -")
        Setting("ReplacementCharacter", "_")
        Assert.Equal("a_b_c.pdf", NewName(mail, "<subject>"))
        Setting("ReplacementCharacter", "")
        Assert.Equal("abc.pdf", NewName(mail, "<subject>"))
    End Sub

    <Fact>
    Public Sub EmbeddedAttachmentsAreNotRenamed()
        Setting("AlwaysPromptToRename", "False")
        Dim mail As MailItem = NewMail("Embedded", "logo.png", "hidden.png", "shown.png")
        ' The first attachment's content id is referenced by the HTML body, the second carries a
        ' flag set to true, and the third has a content id that the body never uses, so only the
        ' third is expected to be renamed.
        mail.HTMLBody = "<img src=""cid:logo@1"">"
        mail.Attachments(1).PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x3712001F", "logo@1")
        mail.Attachments(2).PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x7FFE000B", True)
        mail.Attachments(3).PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x3712001F", "unused@2")
        Explorer.Selection.Add(mail)

        AddIn.YSButtonAction(1, False)

        ' NamesOf sorts the names, so order here is alphabetical, not attachment order.
        Assert.Equal({"Embedded - 2024-03-05 14-07 - shown.png", "hidden.png", "logo.png"}, NamesOf(mail))
    End Sub

    ''' <summary>
    ''' Sending renames only when prompting is on; arrival renames when both automatic renaming and
    ''' prompting are on. A prompt answers with "prompted.pdf", and the prompt count must match the
    ''' prompt setting.
    ''' </summary>
    <Theory>
    <InlineData(EventSelectors.EventSelectorType.etActionExecute, "AutomaticallyRenameWhenSending", "False", "False", "a.pdf")>
    <InlineData(EventSelectors.EventSelectorType.etActionExecute, "AutomaticallyRenameWhenSending", "False", "True", "prompted.pdf")>
    <InlineData(EventSelectors.EventSelectorType.etByClass, "AutomaticallyRenameWhenReceiving", "False", "False", "a.pdf")>
    <InlineData(EventSelectors.EventSelectorType.etByClass, "AutomaticallyRenameWhenReceiving", "True", "True", "prompted.pdf")>
    Public Sub SendAndArrivalFollowTheirSettings(ByVal selector As EventSelectors.EventSelectorType, ByVal automatic As String,
                                                 ByVal automaticValue As String, ByVal prompt As String, ByVal expected As String)
        Setting(automatic, automaticValue)
        Setting("AlwaysPromptToRename", prompt)
        Dim mail As MailItem = NewMail("Auto", "a.pdf")

        Dim prompts As List(Of String) = Answering(Typing("prompted.pdf"), Sub() AddIn.YSItemEvent(selector, mail, False, "", ""))

        Assert.Equal({expected}, NamesOf(mail))
        Assert.Equal(If(prompt = "True", 1, 0), prompts.Count)
    End Sub

    <Fact>
    Public Sub FolderSubscriptionAnsweringMinus2ResetsTheFoldersAndTellsTheUser()
        Setting("FolderCount", "3")
        ' A subscription result of -2 must clear the saved folder count to zero and show exactly
        ' one notice.
        Engine.SubscribeResult = -2

        Dim notices As List(Of String) = Answering(PressingOk, Sub() AddIn.YSExplorerOpen(Explorer))

        Assert.Equal({"Rename Attachments Add-In"}, notices)
        Assert.Equal("0", GetSetting(AppTitle, "RenameAttachments", "FolderCount"))
    End Sub

    <Fact>
    Public Sub ToolbarButtonsFollowTheSetting()
        Setting("ShowRenameButtonsInToolbar", "False")
        AddIn.YSExplorerOpen(Explorer)
        AddIn.YSInspectorOpen(New Inspector(OlApp, NewMail("Open")))
        ' With the buttons hidden, the engine is expected to record these entries, and GetVisible
        ' reports "False".
        Assert.Equal({"Explorer 3", "Inspector 4"}, Engine.Buttons)
        Assert.Equal("False", AddIn.YSSendMessage("GetVisible"))
    End Sub

    <Fact>
    Public Sub AttachmentSelectionIsUsedOnceThenDropped()
        Setting("AlwaysPromptToRename", "False")
        Dim mail As MailItem = NewMail("Picked", "one.pdf", "two.pdf")
        Dim inspector As New Inspector(OlApp, mail)
        inspector.Activate()
        ' The attachment selection event picks the second attachment, so the first button press
        ' prompts for it alone and renames two.pdf to first.pdf.
        AddIn.YSItemEvent(EventSelectors.EventSelectorType.etOthers, New AttachmentSelection(mail.Attachments(2)), False, "", "")

        Answering(Typing("first.pdf"), Sub() AddIn.YSButtonAction(4, False))
        Assert.Equal({"first.pdf", "one.pdf"}, NamesOf(mail))

        ' The selection is used once, so the next press prompts for both attachments, and
        ' cancelling each leaves the names unchanged.
        Dim prompts As List(Of String) = Answering(Cancelling, Sub() AddIn.YSButtonAction(4, False))
        Assert.Equal(2, prompts.Count)
        Assert.Equal({"first.pdf", "one.pdf"}, NamesOf(mail))
    End Sub

    <Fact>
    Public Sub LockedExtensionDialogEditsTheNameOnly()
        Setting("LockFilenameExtension", "True")
        Dim mail As MailItem = NewMail("Locked", "a.pdf", "b.pdf")
        Explorer.Selection.Add(mail)
        Dim pressingEnter As Action(Of Form) =
            Sub(box)
                Dim name As TextBox = box.Controls.OfType(Of TextBox).First()
                ' The dialog lists the attachments in turn: the one for b.pdf is edited, and the
                ' one for a.pdf is cancelled.
                name.Text = If(name.Text.StartsWith("Locked - 2024-03-05 14-07 - b"), "edited", "cancelled")
                If name.Text = "edited" Then
                    ' OnKeyPress is protected, so reflection is used to deliver a carriage return
                    ' as if Enter were pressed in the name field.
                    GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(name, {New KeyPressEventArgs(ChrW(13))})
                Else
                    box.DialogResult = DialogResult.Cancel
                End If
            End Sub

        Dim prompts As List(Of String) = Answering(pressingEnter, Sub() AddIn.YSButtonAction(1, False))

        Assert.Equal({"Rename Attachments", "Rename Attachments"}, prompts)
        ' With the extension locked, only the name part was edited, so ".pdf" is kept on "edited".
        Assert.Equal({"a.pdf", "edited.pdf"}, NamesOf(mail))
    End Sub
End Class
