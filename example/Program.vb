' The start: does the engine's and Outlook's part and no more. One mail with the subject given first
' and one attachment per file named after it, selected in the active explorer; the add-in is started
' and its explorer toolbar button (id 1) clicked, as the engine would.
Imports System.IO
Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop.Outlook
Imports RenameAttachments

Module Program
    Sub Main(ByVal args As String())
        Dim olApp As New Application
        Dim mail As New MailItem With {.Subject = args(0), .ReceivedTime = Now}
        For Each fileName As String In args.Skip(1)
            mail.Attachments.Add(Path.GetFullPath(fileName))
        Next
        Dim explorer As New Explorer(olApp)
        explorer.Selection.Add(mail)
        explorer.Activate()

        Dim engine As New CEngineStandIn(olApp)
        Dim addIn As IModuleAPI = New CRenameAttachments
        addIn.YSStartup(engine)
        addIn.YSExplorerOpen(explorer)
        addIn.YSButtonAction(1, False)
        For index As Integer = 1 To mail.Attachments.Count
            Console.WriteLine(mail.Attachments(index).FileName)
        Next
        addIn.YSShutdown()
    End Sub
End Module
