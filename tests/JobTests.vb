''' <summary>One test a job of the add-in, each through IModuleAPI as the engine calls it.</summary>
Public Class JobTests
    Inherits Scene

    <Fact>
    Public Sub ExplorerButtonRenamesTheSelectedMailsAttachments()
        Setting("AlwaysPromptToRename", "False")
        Dim mail As MailItem = NewMail("Quarterly report", "figures.pdf", "notes.txt")
        Explorer.Selection.Add(mail)
        AddIn.YSExplorerOpen(Explorer)

        Assert.Equal(1, AddIn.YSButtonAction(1, False))

        Assert.Equal({"Quarterly report - 2024-03-05 02-07 - figures.pdf", "Quarterly report - 2024-03-05 02-07 - notes.txt"}, NamesOf(mail))
        Assert.Equal("figures.pdf", ContentOf(mail.Attachments.Cast(Of Attachment).First(Function(a) a.FileName.EndsWith(".pdf"))))
    End Sub
End Class
