''' <summary>One test a job of the add-in, each through IModuleAPI as the engine calls it.</summary>
Public Class JobTests
    Inherits Scene

    ''' <summary>
    ''' Builds its own add-in instead of the scene's, so startup runs on a fresh one: YSStartup
    ''' answers 0 and saves the add-in id "61" in the RenameAttachments settings section, and the
    ''' Version text must parse as a System.Version.
    ''' </summary>
    <Fact>
    Public Sub StartupKeepsTheEngineAndSavesTheAddInId()
        Dim addIn As IModuleAPI = New CRenameAttachments
        Assert.Equal(0, addIn.YSStartup(Engine))
        Assert.Equal("61", GetSetting(AppTitle, "RenameAttachments", "AddInId"))
        Assert.Equal({"61", "RenameAttachments", "Rename Attachments Add-In", ""}, {addIn.Key, addIn.RegistryName, addIn.FriendlyName, addIn.User})
        Assert.NotNull(System.Version.Parse(addIn.Version))
    End Sub

    ''' <summary>
    ''' An explorer gets toolbar buttons 1 and 3, which the engine records in call order, and the
    ''' add-in subscribes to etActionExecute and etByClass, the two events that the send and arrival
    ''' tests below raise.
    ''' </summary>
    <Fact>
    Public Sub ExplorerOpenAddsButtonsAndSubscribes()
        Assert.Equal(0, AddIn.YSExplorerOpen(Explorer))
        Assert.Equal({"Explorer 1", "Explorer 3"}, Engine.Buttons)
        Assert.Equal({"etActionExecute", "etByClass"}, Engine.Subscriptions.Select(Function(s) s.ToString()))
    End Sub

    ''' <summary>
    ''' An inspector gets buttons 2 and 4 instead, so each button id tells the button action which
    ''' kind of window it came from.
    ''' </summary>
    <Fact>
    Public Sub InspectorOpenAddsButtons()
        AddIn.YSInspectorOpen(New Inspector(OlApp, NewMail("Open")))
        Assert.Equal({"Inspector 2", "Inspector 4"}, Engine.Buttons)
    End Sub

    ''' <summary>
    ''' "GetVisible" answers the toolbar setting as text, here "True"; every other message gets
    ''' "noerror".
    ''' </summary>
    <Fact>
    Public Sub GetVisibleAnswersTheToolbarSetting()
        Assert.Equal("True", AddIn.YSSendMessage("GetVisible"))
        Assert.Equal("noerror", AddIn.YSSendMessage("Anything else"))
    End Sub

    ''' <summary>
    ''' With AlwaysPromptToRename off, button 1 renames each attachment of the selected mail to its
    ''' subject, its received time with dashes for colons, and its old name, joined by " - ".
    ''' Nothing is shown, so the list that Answering returns stays empty, and the action answers 1.
    ''' </summary>
    <Fact>
    Public Sub ExplorerButtonRenamesTheSelectedMailsAttachments()
        Setting("AlwaysPromptToRename", "False")
        Dim mail As MailItem = NewMail("Quarterly report", "figures.pdf", "notes.txt")
        Explorer.Selection.Add(mail)
        AddIn.YSExplorerOpen(Explorer)

        Assert.Empty(Answering(PressingOk, Sub() Assert.Equal(1, AddIn.YSButtonAction(1, False))))

        Dim renamed As String() = {"Quarterly report - 2024-03-05 14-07 - figures.pdf", "Quarterly report - 2024-03-05 14-07 - notes.txt"}
        Assert.Equal(renamed, NamesOf(mail))
        ' Renaming keeps the bytes: the .pdf still reads back as the content it was built with.
        Assert.Equal("figures.pdf", ContentOf(mail.Attachments.Cast(Of Attachment).First(Function(a) a.FileName.EndsWith(".pdf"))))

        ' With an inline reply open, the button renames the reply's attachments and leaves the selected mail's.
        Dim reply As MailItem = NewMail("Reply", "answer.pdf")
        ' An open inline reply wins over the selection: only the reply's attachment is renamed,
        ' and the selected mail keeps the names it had.
        Explorer.ActiveInlineResponse = reply
        AddIn.YSButtonAction(1, False)
        Assert.Equal({"Reply - 2024-03-05 14-07 - answer.pdf"}, NamesOf(reply))
        Assert.Equal(renamed, NamesOf(mail))
    End Sub

    ''' <summary>
    ''' Button 2 works on the mail of the active inspector.
    ''' </summary>
    <Fact>
    Public Sub InspectorButtonRenamesTheOpenMailsAttachments()
        Setting("AlwaysPromptToRename", "False")
        Dim mail As MailItem = NewMail("Contract", "draft.docx")
        Dim inspector As New Inspector(OlApp, mail)
        inspector.Activate()
        AddIn.YSInspectorOpen(inspector)

        Assert.Equal(1, AddIn.YSButtonAction(2, False))

        Assert.Equal({"Contract - 2024-03-05 14-07 - draft.docx"}, NamesOf(mail))
    End Sub

    ''' <summary>
    ''' The etOthers event hands over an attachment selection that holds only the first attachment,
    ''' and button 3 then renames just that one. AlwaysPromptToRename is left unset here, so one
    ''' prompt appears, and OK keeps the proposed name.
    ''' </summary>
    <Fact>
    Public Sub ContextMenuButtonRenamesOnlyThePickedAttachments()
        Dim mail As MailItem = NewMail("Invoice", "invoice.pdf", "terms.pdf")
        Explorer.Selection.Add(mail)
        AddIn.YSExplorerOpen(Explorer)
        AddIn.YSItemEvent(EventSelectors.EventSelectorType.etOthers, New AttachmentSelection(mail.Attachments(1)), False, "", "")

        Dim prompts As List(Of String) = Answering(PressingOk, Sub() AddIn.YSButtonAction(3, False))

        Assert.Equal({"Rename Attachments Add-In"}, prompts)
        Assert.Equal({"Invoice - 2024-03-05 14-07 - invoice.pdf", "terms.pdf"}, NamesOf(mail))
    End Sub

    ''' <summary>
    ''' On send (etActionExecute) with AutomaticallyRenameWhenSending on, the rename needs no
    ''' answer. The add-in reports to the module "EngineQueue" in this order: Processing with the
    ''' item hash, then Busy, then Done with the hash and Complete, then Ready.
    ''' </summary>
    <Fact>
    Public Sub SendRenamesSilentlyAndReportsToTheQueue()
        Setting("AutomaticallyRenameWhenSending", "True")
        Dim mail As MailItem = NewMail("Outgoing", "plan.pdf")

        AddIn.YSItemEvent(EventSelectors.EventSelectorType.etActionExecute, mail, False, "parent", "")

        Assert.Equal({"Outgoing - 2024-03-05 14-07 - plan.pdf"}, NamesOf(mail))
        ' The hash is the MD5-derived GUID of the registry name, the parent entry id passed to
        ' YSItemEvent, the subject, the received time as text and the entry id, concatenated in
        ' that order.
        Dim hash As String = ElnetoShared.YSUtil_GetMD5FromStringConvertToGUID("RenameAttachments" & "parent" & "Outgoing" & mail.ReceivedTime.ToString() & mail.EntryID).ToString()
        Assert.Equal({"EngineQueue: RenameAttachments; Status:Processing; " & hash, "EngineQueue: RenameAttachments; Status:Busy",
                      "EngineQueue: RenameAttachments; Status:Done; " & hash & "; Complete", "EngineQueue: RenameAttachments; Status:Ready"}, Engine.Messages)
    End Sub

    ''' <summary>
    ''' Arrival (etByClass) renames the same way when AutomaticallyRenameWhenReceiving is on, and it
    ''' sends the same four queue messages.
    ''' </summary>
    <Fact>
    Public Sub ArrivalInAWatchedFolderRenamesSilently()
        Setting("AutomaticallyRenameWhenReceiving", "True")
        Dim mail As MailItem = NewMail("Incoming", "scan.pdf")

        AddIn.YSItemEvent(EventSelectors.EventSelectorType.etByClass, mail, False, "", "")

        Assert.Equal({"Incoming - 2024-03-05 14-07 - scan.pdf"}, NamesOf(mail))
        Assert.Equal(4, Engine.Messages.Count)
    End Sub

    ''' <summary>
    ''' Each token is replaced in place. &lt;attachment name&gt; gives "sheet" without its
    ''' extension, &lt;increment&gt; gives 1 for the first name, and the old extension ".xlsx" goes
    ''' after the whole template.
    ''' </summary>
    <Fact>
    Public Sub NewNameFillsEveryToken()
        Dim mail As MailItem = NewMail("Budget", "sheet.xlsx")
        mail.SenderName = "Ann Lee"
        mail.SenderEmailType = "SMTP"
        mail.SenderEmailAddress = "ann@example.com"
        mail.To = "Bob"

        Dim name As String = RenameAttachmentsShared.FetchNewAttachmentName(mail, mail.Attachments(1),
            "<received date> <sender name> <sender address> <to> <subject> <attachment name> <increment>")

        Assert.Equal("2024-03-05 14-07 Ann Lee ann@example.com Bob Budget sheet 1.xlsx", name)
    End Sub

    ''' <summary>
    ''' With no setting changed the prompt appears, and the typed text becomes the whole new name,
    ''' extension included.
    ''' </summary>
    <Fact>
    Public Sub PromptRenamesToTheTypedName()
        Dim mail As MailItem = NewMail("Typed", "old.pdf")
        Explorer.Selection.Add(mail)

        Answering(Typing("typed.pdf"), Sub() AddIn.YSButtonAction(1, False))

        Assert.Equal({"typed.pdf"}, NamesOf(mail))
    End Sub

    ''' <summary>
    ''' "logo1.png" matches the wildcard entry "logo*.png", and the .msg attachment is skipped too,
    ''' so only report.pdf is renamed. One notice, recorded as "Rename Attachments", is shown.
    ''' </summary>
    <Fact>
    Public Sub ExceptedAndMsgAttachmentsAreLeftAlone()
        Setting("AlwaysPromptToRename", "False")
        Setting("ExceptionsList", "logo*.png; signature.txt")
        Dim mail As MailItem = NewMail("Kept", "logo1.png", "forwarded.msg", "report.pdf")
        Explorer.Selection.Add(mail)

        Dim notices As List(Of String) = Answering(PressingOk, Sub() AddIn.YSButtonAction(1, False))

        Assert.Equal({"Rename Attachments"}, notices)
        Assert.Equal({"forwarded.msg", "Kept - 2024-03-05 14-07 - report.pdf", "logo1.png"}, NamesOf(mail))
    End Sub

    ''' <summary>
    ''' After shutdown, the last log line ends in CLog's "module.function: message" form. Starting
    ''' again with a new engine sends the next buttons to that engine.
    ''' </summary>
    <Fact>
    Public Sub ShutdownLogsAndDropsTheEngine()
        AddIn.YSShutdown()

        Assert.EndsWith("RenameAttachments.Shutdown: RenameAttachments is stopping", File.ReadAllLines(Folder & "log.txt").Last())
        Dim nextEngine As New CEngineStandIn(OlApp)
        AddIn.YSStartup(nextEngine)
        AddIn.YSExplorerOpen(Explorer)
        Assert.Equal(2, nextEngine.Buttons.Count)
    End Sub

    ''' <summary>
    ''' GetAllSettings gives name and value pairs, which Cast flattens as name, value, name, and so
    ''' on, so the even positions hold the names. Only AddInId and InitializeValuesWanted ("0") are
    ''' saved, and the suite's AppDataFolder setting stays unset.
    ''' </summary>
    <Fact>
    Public Sub WithoutAVolumeLicenceOnlyTheInitializeFlagIsCleared()
        AddIn.YSExplorerOpen(Explorer)

        Assert.Equal("0", GetSetting(AppTitle, "RenameAttachments", "InitializeValuesWanted"))
        Assert.Equal({"AddInId", "InitializeValuesWanted"}, GetAllSettings(AppTitle, "RenameAttachments").Cast(Of String).Where(Function(v, i) i Mod 2 = 0).OrderBy(Function(n) n))
        Assert.Equal("", GetSetting(AppTitle, "ElnetoSoftware", "AppDataFolder"))
    End Sub
End Class
