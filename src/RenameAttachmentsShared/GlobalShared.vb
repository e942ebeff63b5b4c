' Builds a new attachment file name from a user-defined pattern of placeholder tokens filled from
' the mail item, and writes each step to a shared log. FetchNewAttachmentName replaces the tokens
' in a fixed order: received date, sender name, sender address, To recipients, subject, attachment
' name, then increment. It then cleans the whole result, re-attaches the original extension and
' applies the user's excluded characters. Settings are read from the application's stored settings
' under the RenameAttachments section, using the preference names declared here, and the increment
' counter is written back there. Any runtime error shows a message naming the last progress marker
' and returns an empty string.
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Reflection
Imports Redemption
Imports ElnetoShared


Namespace RenameAttachmentsShared
Public Module GlobalShared

    Public Const m_addInId As Integer = 61
    ''' <summary>
    ''' Section under which every GetSetting and SaveSetting call here reads and writes, and the
    ''' source name passed to the log.
    ''' </summary>
    Public Const m_section As String = "RenameAttachments"
    Public Const m_friendlyName As String = "Rename Attachments Add-In"

    'my preferences
    Public Const m_prefRenameFormat = "RenameFormat"
    ''' <summary>
    ''' Value names stored under m_section; this module itself reads only the date format,
    ''' increment, excluded characters and replacement character keys.
    ''' </summary>
    Public Const m_prefRenameDateTimeFormat As String = "RenameDateTimeFormat"
    Public Const m_prefRenameIncrement As String = "RenameIncrement"
    Public Const m_prefAutomaticallyRenameWhenSending As String = "AutomaticallyRenameWhenSending"
    Public Const m_prefAutomaticallyRenameWhenReceiving As String = "AutomaticallyRenameWhenReceiving"
    Public Const m_prefFolderCount As String = "FolderCount"
    Public Const m_prefFolderName As String = "FolderName"
    Public Const m_prefFolderEntryId As String = "FolderEntryId"
    Public Const m_prefFolderStoreId As String = "FolderStoreId"
    Public Const m_prefFilterEnabled As String = "FilterEnabled"
    Public Const m_prefFilterSubjectEnabled As String = "FilterSubjectEnabled"
    Public Const m_prefFilterSubjectText As String = "FilterSubjectText"
    Public Const m_prefFilterSenderNameEnabled As String = "FilterSenderNameEnabled"
    Public Const m_prefFilterSenderNameText As String = "FilterSenderNameText"
    Public Const m_prefFilterAttachmentNameEnabled As String = "FilterAttachmentNameEnabled"
    Public Const m_prefFilterAttachmentNameText As String = "FilterAttachmentNameText"
    Public Const m_prefShowRenameButtonsInToolbar As String = "ShowRenameButtonsInToolbar"
    Public Const m_prefLockFilenameExtension As String = "LockFilenameExtension"
    Public Const m_prefAlwaysPromptToRename As String = "AlwaysPromptToRename"
    Public Const m_prefExceptionsList As String = "ExceptionsList"
    Public Const m_prefExcludedCharacters As String = "ExcludedCharacters"
    Public Const m_prefReplacementCharacter As String = "ReplacementCharacter"
    Public Const m_prefDisableAutoSettings As String = "DisableAutoSettings"

    ''' <summary>
    ''' Tokens are matched case-insensitively, so "&lt;Subject&gt;" works too, and text outside the
    ''' tokens is copied as written.
    ''' </summary>
    Public Const m_defaultRenameFormat As String = "<subject> - <received date> - <attachment name>"
    ''' <summary>
    ''' Must be a .NET custom date format string; any "/" or ":" it produces is later turned into a
    ''' dash.
    ''' </summary>
    Public Const m_defaultRenameDateTimeFormat As String = "yyyy-MM-dd HH-mm"
    ''' <summary>
    ''' Value used for &lt;increment&gt; when no counter has been saved yet.
    ''' </summary>
    Public Const m_prefDefaultRenameIncrement As Integer = 1

    ''' <summary>
    ''' Returns the new name with the original extension, or an empty string on error, because the
    ''' return value is set to empty before any work.
    ''' </summary>
    Public Function FetchNewAttachmentName(ByVal olEmail As Outlook.MailItem, olAttachment As Outlook.Attachment, renameFormat As String) As String

        ' Any error jumps to Error_Handler, which reports lineNumber, so each lineNumber
        ' assignment below is a progress marker and not a real source line.
        On Error GoTo Error_Handler

        FetchNewAttachmentName = ""

        Dim lineNumber As Integer = 2


        ' Stem and extension are split up front so the pattern only ever shapes the stem; the
        ' extension is appended unchanged at the end.
        Dim AttachmentName As String = Path.GetFileNameWithoutExtension(olAttachment.FileName)
        Dim Extension As String = Path.GetExtension(olAttachment.FileName)

        'outlook limits filenames to 260 characters (including directory)
        Dim AttachmentNameMaxLen As Integer = 260 - 10  'leave room for other stuff

        lineNumber = 4

        Dim s As String
        Dim newName As String
        Dim NewFileName As String
        Dim x As Integer

        newName = renameFormat

        WriteToLog("FetchNewAttachmentName", "Rename Keywords: " & newName)

        lineNumber = 6

        'Received Date
        If newName.IndexOf("<received date>", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            lineNumber = 8
            ' The format is read only when the date token is present.
            s = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefRenameDateTimeFormat, m_defaultRenameDateTimeFormat)
            Dim ReplacementDate As Date = olEmail.ReceivedTime
            WriteToLog("FetchNewAttachmentName", "Replacement Date: " & ReplacementDate.ToString(s))

            'merge and fix problem recipients have with automated senders
            If ReplacementDate.Year = 4501 Then
                ReplacementDate = olEmail.SentOn
                WriteToLog("FetchNewAttachmentName", "New Replacement Date: " & ReplacementDate.ToString(s))
            End If

            NewFileName = ReplacementDate.ToString(s)
            ' Separators that are invalid in file names become dashes, so a format such as
            ' "dd/MM/yyyy HH:mm" still gives a valid name.
            NewFileName = Replace(NewFileName, "/", "-")
            NewFileName = Replace(NewFileName, ":", "-")
            newName = Replace(newName, "<received date>", NewFileName, 1, -1, CompareMethod.Text)
        End If

        lineNumber = 10

        'Sender Name
        If InStr(1, newName, "<sender name>", CompareMethod.Text) <> 0 Then
            lineNumber = 12
            Dim SenderName As String
            SenderName = olEmail.SenderName
            newName = Replace(newName, "<sender name>", SenderName, 1, -1, CompareMethod.Text)
        End If

        lineNumber = 14

        'Sender Address
        If InStr(1, newName, "<sender address>", CompareMethod.Text) <> 0 Then
            lineNumber = 16
            Dim senderAddress As String
            Dim acheck As New ElnetoShared.CExtendedMAPIProperties
            Dim smOlEmail As Redemption.SafeMailItem
            ' The address is read through a Redemption SafeMailItem wrapping the same mail.
            ' Exchange ("EX") senders are converted to SMTP; other senders, or a missing sender,
            ' use the plain sender address lookup.
            smOlEmail = CreateObject("SSOutlook.SSSafeMailItem")
            smOlEmail.Item = olEmail
            If smOlEmail.Sender IsNot Nothing Then
                lineNumber = 18
                Dim sender As Redemption.AddressEntry
                sender = smOlEmail.Sender
                If sender.Type = "EX" Then
                    senderAddress = acheck.GetSMTPAddress(sender)
                Else
                    lineNumber = 20
                    senderAddress = acheck.GetSenderEmailAddress(smOlEmail)
                End If
                sender = Nothing
            Else
                lineNumber = 22
                senderAddress = acheck.GetSenderEmailAddress(smOlEmail)
            End If
            lineNumber = 24

            smOlEmail = Nothing
            newName = Replace(newName, "<sender address>", senderAddress, 1, -1, CompareMethod.Text)
            acheck = Nothing
        End If

        lineNumber = 26

        'Recipients (To)
        If InStr(1, newName, "<to>", CompareMethod.Text) <> 0 Then
            lineNumber = 28
            Dim toAddress As String
            Dim acheck As New ElnetoShared.CExtendedMAPIProperties
            Dim smOlEmail As Redemption.SafeMailItem
            smOlEmail = CreateObject("SSOutlook.SSSafeMailItem")
            smOlEmail.Item = olEmail
            toAddress = ""
            ' Only the first three recipients are kept, e.g. "A; B; C; D" becomes "A; B; C (and
            ' others)"; an empty To field replaces the token with nothing.
            If smOlEmail.To <> "" Then
                lineNumber = 30
                toAddress = smOlEmail.To
                Dim Splitter() As String = {"; "}
                Dim recipients() As String = toAddress.Split(Splitter, StringSplitOptions.RemoveEmptyEntries)
                If recipients.Length = 1 Then
                    toAddress = recipients(0)
                ElseIf recipients.Length = 2 Then
                    toAddress = recipients(0) & "; " & recipients(1)
                ElseIf recipients.Length = 3 Then
                    toAddress = recipients(0) & "; " & recipients(1) & "; " & recipients(2)
                ElseIf recipients.Length > 3 Then
                    toAddress = recipients(0) & "; " & recipients(1) & "; " & recipients(2) & " (and others)"
                End If
            End If
            lineNumber = 32

            smOlEmail = Nothing
            newName = Replace(newName, "<to>", toAddress, 1, -1, CompareMethod.Text)
            acheck = Nothing
        End If

        lineNumber = 34

        'Subject
        If InStr(1, newName, "<subject>", CompareMethod.Text) <> 0 Then
            Dim Subject As String = olEmail.Subject
            ' Empty subjects, and subjects made entirely of invalid characters, become a
            ' placeholder so this segment is never blank.
            If Subject = "" Then
                Subject = "[no email subject]"
            Else
                lineNumber = 36
                Subject = YSUtil_MakeValidFileName(Subject)
                If Subject = "" Then    ' in case what was subject was all invalid characters
                    Subject = "[no email subject]"
                End If

                ' A subject longer than the 250-character budget is cut to 249 characters; this
                ' limits only the subject, not the final name.
                lineNumber = 38
                'outlook limits filenames to 260 characters (including directory)
                If Subject.Length > AttachmentNameMaxLen Then
                    Subject = Subject.Substring(0, AttachmentNameMaxLen - 1)
                End If
            End If

            lineNumber = 40
            WriteToLog("FetchNewAttachmentName", "Subject: " & Subject)
            newName = Replace(newName, "<subject>", Subject, 1, -1, CompareMethod.Text)
        End If

        WriteToLog("FetchNewAttachmentName", "NewFileName after Subject: " & newName)

        lineNumber = 44

        'Attachment Name
        If AttachmentName <> "" Then
            lineNumber = 46
            s = YSUtil_MakeValidFileName(AttachmentName)
            newName = Replace(newName, "<attachment name>", s, 1, -1, CompareMethod.Text)
        End If

        lineNumber = 48

        'Increment
        x = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefRenameIncrement, m_prefDefaultRenameIncrement)
        Dim searchStartPos As Integer = newName.IndexOf("<increment>", System.StringComparison.OrdinalIgnoreCase)
        If searchStartPos >= 0 Then
            lineNumber = 50
            newName = Replace(newName, "<increment>", x, 1, -1, CompareMethod.Text)
            x = x + 1
            SaveSetting(YSUtil_GetAppTitle(), m_section, m_prefRenameIncrement, x)
        End If

        lineNumber = 52

        ' The whole name is cleaned again because pattern text and the sender and recipient values
        ' were inserted without cleaning.
        NewFileName = YSUtil_MakeValidFileName(newName) & Extension

        lineNumber = 54

        'Remove any unwanted characters the user wants excluded or replaced
        Dim excludeChars As String = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefExcludedCharacters, "")
        ' Each character of the setting is replaced everywhere, extension included: with " -"
        ' excluded and "_" as replacement, "A - B.pdf" becomes "A___B.pdf". An empty replacement
        ' deletes those characters. x is reused as the loop index because the counter has already
        ' been saved.
        If excludeChars <> "" Then
            lineNumber = 56
            Dim replacementChar As String = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefReplacementCharacter, "")
            Dim excludeCharsUpper As Integer = excludeChars.Length
            For x = 1 To excludeCharsUpper
                Dim excChar As String = excludeChars(x - 1)
                NewFileName = NewFileName.Replace(excChar, replacementChar)
            Next
            WriteToLog("FetchNewAttachmentName", "NewfileName: " & NewFileName)
        End If

        Return NewFileName

Error_Handler:

        ' Shown to the user rather than logged; Exit Function then returns the empty string set at
        ' the start.
        Dim msg As String = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, , "RenameAttachments.FetchNewAttachmentName")

        Exit Function

    End Function

    ''' <summary>
    ''' Creates a fresh logger for each message and files the message under m_section with the
    ''' caller's name.
    ''' </summary>
    Public Sub WriteToLog(ByVal moduleName As String, ByVal message As String)

        Dim log As New ElnetoShared.CLog
        log.SaveMessage(m_section, moduleName, message)
        log = Nothing

    End Sub

End Module

End Namespace
