' Renames Outlook mail attachments, either when the user clicks a toolbar or context-menu button
' or automatically when the host engine reports a mail event, and registers itself with that
' engine as a module. Startup loads strings and records the add-in id. Opening an explorer binds
' the RDO session, applies one-time per-user presets, adds buttons and subscribes to item events,
' and opening an inspector adds its buttons. Button clicks and item events both end in Rename,
' which saves each chosen attachment to the temp folder under a new name, deletes it and re-adds
' the saved file. Options are per-user registry settings read when needed, and progress goes to
' the engine queue as Busy, Processing, Done, Error and Ready messages.
#Region " Imports "
Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Interaction
#End Region

''' <summary>
''' Implements the engine's module contract. The engine calls the members through the interface, so
''' their Implements clauses and signatures must stay as they are, while the Private access level
''' does not stop those interface calls.
''' </summary>
Public Class CRenameAttachments
    Implements IModuleAPI

#Region " Private Variables "
    ''' <summary>
    ''' Identifiers for the four buttons this module adds. The engine passes the clicked one back to
    ''' YSButtonAction, which branches on these values, so each must stay distinct.
    ''' </summary>
    Private Const m_explorerButtonId As Integer = 1
    Private Const m_inspectorButtonId As Integer = 2
    Private Const m_contextMenuExplorerButtonId As Integer = 3
    Private Const m_contextMenuInspectorButtonId As Integer = 4
    ''' <summary>
    ''' Engine reference kept from the first YSStartup call and used by every callback for the
    ''' Outlook application, logging and queue messages. YSShutdown clears it, and after that
    ''' WriteToLog would fail.
    ''' </summary>
    Private m_engine As IEngineAPI
    ''' <summary>
    ''' RDO session that is created again and bound to Outlook's MAPI session each time an explorer
    ''' opens.
    ''' </summary>
    Private m_RDOSession As Redemption.RDOSession
    Private m_langStrings As Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Attachments the user selected, captured in YSItemEvent from an etOthers event. A
    ''' context-menu click renames just these and then releases and clears the field, and a newer
    ''' etOthers event replaces them.
    ''' </summary>
    Private m_attachmentSelection As AttachmentSelection
#End Region

    Private Sub Class_Terminate_Renamed()
        m_engine = Nothing
    End Sub

#Region " IModuleAPI Functions Implementation "

    ''' <summary>
    ''' Module key is the shared add-in id as text, the same value YSStartup writes to settings.
    ''' </summary>
    Private ReadOnly Property Key() As String Implements IModuleAPI.Key
        Get
            Return CStr(RenameAttachmentsShared.m_addInId)
        End Get
    End Property

    Private ReadOnly Property RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            Return "RenameAttachments"
        End Get
    End Property

    Private ReadOnly Property FriendlyName() As String Implements IModuleAPI.FriendlyName
        Get
            Return "Rename Attachments Add-In"
        End Get
    End Property

    ''' <summary>
    ''' Licensed user name. EnsureSettings compares it with fixed names to pick preset settings and
    ''' skips its version check when it is empty.
    ''' </summary>
    Private ReadOnly Property User() As String Implements IModuleAPI.User
        Get
            Return CYSUtil.YSUtil_GetUserNameFromVolumeLicenses()
        End Get
    End Property

    ''' <summary>
    ''' Assembly version, stored as RAVersion so that EnsureSettings can detect an upgrade.
    ''' </summary>
    Private ReadOnly Property Version() As String Implements IModuleAPI.Version
        Get
            Return My.Application.Info.Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The engine is stored only on the first call, so a later call with another engine object
    ''' keeps the first one. Language strings are loaded into m_langStrings by reference. On error
    ''' the user sees a message and the function still returns its default 0, the same value as
    ''' success.
    ''' </summary>
    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup
        On Error GoTo HandleError

        If m_engine Is Nothing Then
            m_engine = CType(Engine, IEngineAPI)
        End If
        ' Records the add-in id under the app title and this module's section of the settings.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "AddInId", CStr(RenameAttachmentsShared.m_addInId))

        'Load Strings
        CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "RenameAttachments")

        YSStartup = 0
        Exit Function


HandleError:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description, , "RenameAttachments.Startup")
        Err.Clear()
    End Function

    ''' <summary>
    ''' Logs the stop and drops the engine and strings. Any callback that uses m_engine after this
    ''' would fail.
    ''' </summary>
    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown
        'Cleanup memory
        On Error GoTo HandleError
        Dim olLog As CLog = New CLog

        olLog.SaveMessage("RenameAttachments", "Shutdown", "RenameAttachments is stopping", False)
        olLog = Nothing

        m_engine = Nothing
        m_langStrings = Nothing


        Exit Function

HandleError:
        CYSUtil.YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err().Description, MsgBoxResult.Ok, "RenameAttachments.YSShutdown")
    End Function

    ''' <summary>
    ''' Answers engine queries. Only GetVisible is recognised and returns the text True or False
    ''' from ShowRenameButtonsInToolbar, which defaults to True. Every other message gets noerror.
    ''' </summary>
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage
        YSSendMessage = "noerror"
        If theMessage = "GetVisible" Then
            ' GetSetting returns text, and it is converted to Boolean on assignment.
            Dim showButtonsInToolbar As Boolean = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "ShowRenameButtonsInToolbar", True)
            If showButtonsInToolbar = True Then
                YSSendMessage = "True"
            Else
                YSSendMessage = "False"
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs on each explorer open. It adds the toolbar button only when enabled, but always adds
    ''' the context-menu button, and then subscribes to action events and per-class item events.
    ''' </summary>
    Private Function YSExplorerOpen(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerOpen
        Dim olApp As Application = m_engine.olApp
        Dim olNamespace As [NameSpace] = olApp.GetNamespace("MAPI")
        m_RDOSession = CreateObject("SSOutlook.SSRDOSession")
        ' Giving the RDO session Outlook's MAPI object makes it share the logged-on profile
        ' instead of logging on separately.
        m_RDOSession.MAPIOBJECT = olNamespace.MAPIOBJECT
        olNamespace = Nothing
        olApp = Nothing

        ' This must run before the toolbar setting is read below, because the one-time presets can
        ' change ShowRenameButtonsInToolbar.
        EnsureSettings()

        Dim showButtonsInToolbar As Boolean = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "ShowRenameButtonsInToolbar", True)
        If showButtonsInToolbar = True Then
            m_engine.YSAddButtonExplorer(Me, m_explorerButtonId, 0, "Rename Attachments Add-In", False, explorer, "RenameAttachments", "Rename Attachments")
        End If

        m_engine.YSAddButtonExplorer(Me, m_contextMenuExplorerButtonId, 0, "Rename Attachments Add-In", False, explorer, "RenameAttachments" & "-" &
                                     "ExplorerContextMenuAttachments", "Rename Attachment(s)")

        ' Subscribes to etActionExecute with empty filters. Those events arrive in YSItemEvent.
        m_engine.YSSubscribeToItemEvent(Me, EventSelectors.EventSelectorType.etActionExecute, "", "")

        ' Subscribes by class using settings stored under the app title and this module's key. A
        ' result of -2 resets FolderCount to 0 and asks the user to pick the watched folders
        ' again.
        Dim returnVal As Integer = m_engine.YSSubscribeToMultipleItemEvents(Me, EventSelectors.EventSelectorType.etByClass, CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments")
        If returnVal = -2 Then
            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "FolderCount", "0")
            Dim theMessage As String = "Please be sure to select the folders to watch again in the Elneto Software configuration window."
            MsgBox(theMessage, MsgBoxStyle.OkOnly, "Rename Attachments Add-In")
        End If

        Return 0
    End Function

    Private Function YSExplorerClose(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerClose
    End Function

    Private Function YSExplorerActivate(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerActivate
    End Function

    Private Function YSExplorerDeactivate(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate
    End Function

    Private Function YSInspectorDeactivate(ByVal inspector As Inspector) As Integer
    End Function

    ''' <summary>
    ''' Adds the inspector toolbar button only when enabled and always adds the context-menu button,
    ''' mirroring YSExplorerOpen. Errors only show a message.
    ''' </summary>
    Private Function YSInspectorOpen(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorOpen
        On Error GoTo HandleError
        Dim showButtonsInToolbar As Boolean = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "ShowRenameButtonsInToolbar", True)
        If showButtonsInToolbar = True Then
            m_engine.YSAddButtonInspector(Me, m_inspectorButtonId, 0, "Rename Attachments Add-In", False, inspector, "RenameAttachments" & "-" &
                                          "Inspector", "Rename Attachments")
        End If
        WriteToLog("YSInspectorOpen", "Load Inspector Context Menu")

        m_engine.YSAddButtonInspector(Me, m_contextMenuInspectorButtonId, 0, "Rename selected attachments", False, inspector, "RenameAttachments" & "-" &
                                      "InspectorContextMenuAttachments", "Rename Attachment(s)")

        Exit Function

HandleError:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description, , "RenameAttachments.YSInspectorOpen")
    End Function

    Private Function YSInspectorClose(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorClose
    End Function

    Private Function YSInspectorActivate(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorActivate
    End Function

    Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate
    End Function

    ''' <summary>
    ''' Dispatches a button click. Toolbar buttons, and context-menu buttons when no attachment
    ''' selection has been captured, rename every visible attachment of the current item or of each
    ''' selected mail. A context-menu button with a captured selection renames only those
    ''' attachments and always prompts. Busy is sent first and Ready on both exit paths, so the
    ''' engine queue is not left busy after an error.
    ''' </summary>
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction
        On Error GoTo HandleError
        m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Busy")

        ' TypeName in the log shows whether a selection is captured, which decides the branch
        ' below.
        WriteToLog("YSButtonAction", "ButtonId: " & buttonId & "; Typename(m_attachmentSelection): " & TypeName(m_attachmentSelection))

        Dim olApp As Application = m_engine.olApp
        Dim olInspector As Inspector
        Dim olExplorer As Explorer
        Dim olItem As Object
        Dim olMailItem As MailItem
        Dim olSelection As Selection
        Dim ind As Integer
        ' Example: id 4 with m_attachmentSelection Nothing takes this inspector branch. Id 4 with
        ' a captured selection skips both of the first two branches and reaches the selection
        ' handling further down.
        If buttonId = m_inspectorButtonId Or (buttonId = m_contextMenuInspectorButtonId And m_attachmentSelection Is Nothing) Then
            olInspector = olApp.ActiveInspector()
            olItem = olInspector.CurrentItem
            If CYSUtil.OutlookTypeName(olItem) = "MailItem" Then
                olMailItem = TryCast(olItem, MailItem)
                If Not olMailItem Is Nothing Then
                    Dim renameAllWanted As Boolean = True
                    ' This default format is used when RenameFormat has never been set.
                    Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                    Dim PromptToRename As Boolean

                    ' Context-menu clicks always prompt. Toolbar clicks prompt according to
                    ' AlwaysPromptToRename, which defaults to True here but to False on the event
                    ' path.
                    If buttonId = m_contextMenuInspectorButtonId Then
                        PromptToRename = True
                    Else
                        PromptToRename = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "AlwaysPromptToRename", True))
                    End If

                    ' ActiveExplorer False makes Rename take the active inspector's current item.
                    Rename(olMailItem, renameAllWanted, renameFormat, PromptToRename, False, False)
                End If
            End If
        ElseIf buttonId = m_explorerButtonId Or (buttonId = m_contextMenuExplorerButtonId And m_attachmentSelection Is Nothing) Then
            olExplorer = olApp.ActiveExplorer
            olSelection = olExplorer.Selection
            Dim tcount As Integer = olSelection.Count
            ' Each selected mail is renamed in turn. Items that are not mail are skipped, and
            ' references are released as the loop goes.
            For ind = tcount To 1 Step -1
                olItem = olSelection(ind)
                If CYSUtil.OutlookTypeName(olItem) = "MailItem" Then
                    olMailItem = TryCast(olItem, MailItem)
                    If Not olMailItem Is Nothing Then
                        Dim renameAllWanted As Boolean = True
                        Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                        Dim PromptToRename As Boolean

                        If buttonId = m_contextMenuExplorerButtonId Then
                            PromptToRename = True
                        Else
                            PromptToRename = CBool(
                                GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "AlwaysPromptToRename", True))
                        End If

                        ' ActiveExplorer True lets Rename prefer an open inline reply over the
                        ' selected mail.
                        Rename(olMailItem, renameAllWanted, renameFormat, PromptToRename, True, False)
                    End If
                    olMailItem = Nothing
                End If
                olItem = Nothing
            Next
            olSelection = Nothing
            olExplorer = Nothing
        Else
            ' This branch is reached for a context-menu id with a captured selection, or for an
            ' unknown id, which matches neither test below and does nothing.
            WriteToLog("YSButtonAction", "Context Menu Button: " & buttonId)

            If buttonId = m_contextMenuExplorerButtonId Then
                olExplorer = olApp.ActiveExplorer
                olSelection = olExplorer.Selection
                For ind = olSelection.Count To 1 Step -1
                    olItem = olSelection(ind)
                    If CYSUtil.OutlookTypeName(olItem) = "MailItem" Then
                        olMailItem = TryCast(olItem, MailItem)
                        If Not olMailItem Is Nothing Then
                            ' renameAllWanted False together with the selection limits Rename to
                            ' the selected attachments.
                            Dim renameAllWanted As Boolean = False
                            Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                            Dim PromptToRename As Boolean = True
                            Rename(olMailItem, renameAllWanted, renameFormat, PromptToRename, True,
                                   False, m_attachmentSelection)

                            ' The selection is released right after use, so a later click without
                            ' a new selection falls back to renaming all attachments.
                            CYSUtil.YSUtil_DestroyComObject(m_attachmentSelection)
                            m_attachmentSelection = Nothing
                        End If
                        olMailItem = Nothing
                    End If
                    olItem = Nothing
                Next
                olSelection = Nothing
                olExplorer = Nothing
            ElseIf buttonId = m_contextMenuInspectorButtonId Then
                olInspector = olApp.ActiveInspector()
                olItem = olInspector.CurrentItem
                If CYSUtil.OutlookTypeName(olItem) = "MailItem" Then
                    olMailItem = TryCast(olItem, MailItem)
                    If Not olMailItem Is Nothing Then
                        Dim renameAllWanted As Boolean = False
                        Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                        Dim PromptToRename As Boolean = True
                        Rename(olMailItem, renameAllWanted, renameFormat, PromptToRename, False,
                               False, m_attachmentSelection)

                        CYSUtil.YSUtil_DestroyComObject(m_attachmentSelection)
                        m_attachmentSelection = Nothing
                    End If
                End If
                olItem = Nothing
                olInspector = Nothing
            End If
        End If
        ' Returns 1 after a handled click. The error path returns the default 0.
        YSButtonAction = 1

        m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Ready")
        Exit Function

HandleError:
        m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Ready")
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description, MsgBoxResult.Ok, "RenameAttachments.YSButtonAction")
    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction
    End Function

    Private Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction
    End Function

    ''' <summary>
    ''' Handles three engine events. etOthers captures an attachment selection. etActionExecute and
    ''' etByClass rename all visible attachments of a mail as passed, without switching to the
    ''' active window's item. Processing and Done messages carry an id built from the item so the
    ''' queue can pair them, and Ready is sent last.
    ''' </summary>
    Private Function YSItemEvent(ByRef eventSelector As EventSelectors.EventSelectorType, ByRef item As Object,
                                 ByRef Cancel As Boolean, ByRef itemParentEntryId As String,
                                 ByRef itemParentFolderId As String) As Integer Implements IModuleAPI.YSItemEvent
        On Error GoTo HandleError

        Dim olMailItem As MailItem
        Dim itemHash As Guid
        ' Any earlier selection is released first, so an etOthers event that carries no selection
        ' leaves the field empty.
        If eventSelector = EventSelectors.EventSelectorType.etOthers Then
            If Not m_attachmentSelection Is Nothing Then
                CYSUtil.YSUtil_DestroyComObject(m_attachmentSelection)
                m_attachmentSelection = Nothing
            End If

            WriteToLog("YSItemEvent.ReminderAlarm", "Typename(item): " & CYSUtil.OutlookTypeName(item))
            If CYSUtil.OutlookTypeName(item) = "AttachmentSelection" Then
                ' Only an AttachmentSelection is kept. Any other item type is just logged.
                m_attachmentSelection = CType(item, AttachmentSelection)
                WriteToLog("YSItemEvent", "Attachments selected: " & m_attachmentSelection.Count)
            End If

        ElseIf eventSelector = EventSelectors.EventSelectorType.etActionExecute Then
            If CYSUtil.OutlookTypeName(item) = "MailItem" Then
                ' Hashes the module name, parent id, subject, received time and entry id into a
                ' GUID, so the same mail in the same folder gives the same id in the Processing,
                ' Done and Error messages.
                itemHash = CYSUtil.YSUtil_GetMD5FromStringConvertToGUID(
                    "RenameAttachments" + itemParentEntryId + item.subject + item.ReceivedTime.ToString + item.EntryId)
                m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Processing; " & itemHash.ToString)
                m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Busy")

                ' The Rename calls below pass ReceivingOrSendingEmail True, so this exact item is
                ' renamed rather than whatever window is active.
                olMailItem = CType(item, MailItem)

                Dim PromptToRename As Boolean = CBool(
                    GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "AlwaysPromptToRename", False))
                Dim AutomaticallyRenameWhenSending As Boolean = CBool(
                                        GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments",
                                        "AutomaticallyRenameWhenSending", False))

                ' Settings cases: with auto on and prompt off, the attachments are renamed
                ' silently. With prompt on, they are renamed with a prompt whatever the auto flag
                ' is. With both off, they are left alone. The two ifs cannot both run, so a mail
                ' is renamed at most once here.
                If AutomaticallyRenameWhenSending And PromptToRename = False Then
                    Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                    Rename(olMailItem, True, renameFormat, False, False, True)
                End If

                If PromptToRename = True Then
                    Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                    Rename(olMailItem, True, renameFormat, True, False, True)
                End If

                m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Done; " & itemHash.ToString & "; Complete")
                m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Ready")
            End If
        ElseIf eventSelector = EventSelectors.EventSelectorType.etByClass Then
            ' On this path the id is built before the type check, from late-bound members of the
            ' item.
            itemHash = CYSUtil.YSUtil_GetMD5FromStringConvertToGUID(
                "RenameAttachments" + itemParentEntryId + item.subject + item.ReceivedTime.ToString + item.EntryId)
            m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Processing; " & itemHash.ToString)
            m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Busy")
            If CYSUtil.OutlookTypeName(item) = "MailItem" Then
                olMailItem = CType(item, MailItem)

                Dim PromptToRename As Boolean = CBool(
                    GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "AlwaysPromptToRename", False))

                Dim AutomaticallyRenameWhenReceiving As Boolean = CBool(
                    GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments",
                    "AutomaticallyRenameWhenReceiving", False))
                ' Makes the same decision as the action path, but driven by
                ' AutomaticallyRenameWhenReceiving.
                If AutomaticallyRenameWhenReceiving And PromptToRename = False Then
                    Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                    Rename(olMailItem, True, renameFormat, False, False, True)
                End If

                If PromptToRename = True Then
                    Dim renameFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                    Rename(olMailItem, True, renameFormat, True, False, True)
                End If
            End If

            m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Done; " & itemHash.ToString & "; Complete")
            m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Ready")
        End If

        Exit Function

HandleError:
        ' Reports the failure with the item id and then Ready, so the engine is not left waiting
        ' on this module.
        m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Error; " & itemHash.ToString & "; Error " & Err().Description)
        m_engine.YSSendMessageToModule("EngineQueue", "RenameAttachments" & "; Status:Ready")
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description, MsgBoxResult.Ok, "RenameAttachments.YSItemEvent")
    End Function

#End Region 'IModuleAPI Functions Implementation

    Private Sub EnsureSettings()
        On Error GoTo HandleError
        'Set value for the wanted initialization
        Dim vers As String

        Dim verAtLastInstall As String

        If Me.User <> "" Then
            verAtLastInstall = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RAVersion", "")
            vers = Me.Version
            WriteToLog("EnsureDefaultSettings", "Comparing " & verAtLastInstall & " to version " & vers)

            If verAtLastInstall = "" Or verAtLastInstall <> vers Then
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RAVersion", Me.Version)
                WriteToLog("EnsureDefaultSettings", "Set to reinitialize newer version")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "InitializeValuesWanted", "1")
            End If
        End If

        Dim initializeWanted As Integer = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "InitializeValuesWanted", "1"))
        If initializeWanted = 1 Then
            'No other changes until previous update is out of service
            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "InitializeValuesWanted", "0")
            ' The flag is already cleared at this point, so the presets below, including this
            ' branch's early exit without any preset, run at most once per version. Each matching
            ' user name gets fixed values for format, extension locking and button and menu
            ' visibility, and some also get a new data folder. A name that matches none of them
            ' gets no presets.
            If Me.User = "Northwind Advisory" Then
                Exit Sub
            ElseIf Me.User = "Birch, Calloway & Dunmore" Then
                MsgBox("This is trial software for testing purposes only.  The final version will " &
                            "not have this message.", MsgBoxStyle.OkOnly, "Rename Attachments Add-In")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<attachment name>")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "LockFilenameExtension", "True")
            ElseIf Me.User = "Ashford, Kellen, Marlow & Tate" Then

                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<attachment name>")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "DisableAutoSettings", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonVisible", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "AddContextMenus", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "ShowRenameButtonsInToolbar", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "LockFilenameExtension", "True")
                ' The new data folder is built from LOCALAPPDATA and ends with a backslash, which
                ' CustomizeAppDataAndLogFilePath needs when it appends file names.
                Dim newLocation As String = Environ("LOCALAPPDATA")
                newLocation &= "\AKMT\Logs\Elneto Software\"
                CustomizeAppDataAndLogFilePath(newLocation)
            ElseIf Me.User = "HarborStone" Then
                MsgBox("This is trial software for testing purposes only.  The final version will " &
                            "not have this message.", MsgBoxStyle.OkOnly, "Rename Attachments Add-In")

            ElseIf Me.User = "Pinecrest Legal" Then

                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "RenameFormat", "<subject> - <received date> - <attachment name>")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "DisableAutoSettings", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonVisible", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "AddContextMenus", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "ShowRenameButtonsInToolbar", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "LockFilenameExtension", "False")
                Dim newLocation As String = Environ("LOCALAPPDATA")
                newLocation &= "\Elneto Software\"
                CustomizeAppDataAndLogFilePath(newLocation)
            End If
        End If

        Exit Sub

HandleError:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description, , "RenameAttachments.EnsureSettings")
    End Sub

    ''' <summary>
    ''' Moves the data folder. It saves the new folder and log path to settings first, creates the
    ''' folder, copies the old log file over with overwrite, then deletes every file in the old
    ''' folder and finally the folder itself. ln records the last step reached, so the error message
    ''' shows where it stopped. The settings already point to the new place even if a later step
    ''' fails.
    ''' </summary>
    Private Sub CustomizeAppDataAndLogFilePath(ByVal newFolderLocation As String)
        Dim ln As Integer = 2
        On Error GoTo handleError
        Dim Files As CFileList
        ' This is read before the settings change, while it still returns the old folder.
        Dim origFolderLocation As String = CYSUtil.YSUtil_GetAppDataFolder(False)
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "AppDataFolder", newFolderLocation)
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFilePathName",
                    newFolderLocation & "ElnetoSoftwareLog.txt")

        ln = 3
        If Not Directory.Exists(newFolderLocation) Then
            Directory.CreateDirectory(newFolderLocation)
        End If

        ln = 4
        Dim ind As Integer
        Dim fileName As String

        ' If the old folder is missing, only the new settings and folder remain and nothing is
        ' moved.
        If Directory.Exists(origFolderLocation) Then
            ln = 6
            Files = New CFileList
            Files.FileNameMask = "*.*"
            Files.FolderName = origFolderLocation

            ' Full paths are formed by plain concatenation of FolderName and the file name.
            For ind = 0 To Files.FileCount - 1
                ln = 8
                fileName = Files.FileName(ind)
                ' Only the log file is carried over. Other files are deleted without being copied.
                If fileName = "ElnetoSoftwareLog.txt" Then
                    ln = 10
                    File.Copy(Files.FolderName & Files.FileName(ind), newFolderLocation & "ElnetoSoftwareLog.txt", True)
                End If
                ln = 12
                File.Delete(Files.FolderName & Files.FileName(ind))
            Next
            ln = 14
            ' The recursive delete also removes any subfolders that the file loop did not touch.
            Directory.Delete(origFolderLocation, True)
        End If
        Exit Sub

handleError:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & ln & ".  Reason: " & Err().Description, , "RenameAttachments.CustomizeAppDataAndLogFilePath")
    End Sub

    ''' <summary>
    ''' Renames the attachments of one mail. Each chosen attachment is saved to the user temp folder
    ''' under its new name, removed, and re-added from that file. It uses the given selection if
    ''' there is one, otherwise all attachments when renameAllWanted is set, otherwise the first one
    ''' whose file name equals the AttachmentName setting. Hidden or embedded attachments, names
    ''' vetoed by the exceptions list, and .msg files are not renamed. Errors show a message with
    ''' the step number ln and end the loop.
    ''' </summary>
    Private Function Rename(ByRef olMailItem As MailItem, ByVal renameAllWanted As Boolean, ByVal renameFormat As String, ByVal promptWanted As Boolean,
                             ByVal ActiveExplorer As Boolean, ByVal ReceivingOrSendingEmail As Boolean, Optional ByVal attachmentSelections As AttachmentSelection = Nothing) As Boolean
        On Error GoTo HandleError
        Dim AttachmentName As String = ""
        Dim olApp As Application = m_engine.olApp
        Dim renameAttachmentWanted As Boolean
        Dim ln As Integer = 4
        Dim inspector As Inspector
        ' For button-driven renames, olMailItem is replaced by the inline response or the
        ' inspector's current item. It is passed ByRef, so the caller's variable changes too.
        ' Attachments is read after this swap, so they are taken from and re-added to the same item.
        If Not ReceivingOrSendingEmail Then
            If ActiveExplorer Then
                Dim explorer As Explorer = m_engine.olApp.ActiveExplorer()
                ' When no inline reply is open, the cast yields Nothing and the passed item is
                ' kept.
                Dim activeInlineResponse As MailItem = CType(explorer.ActiveInlineResponse, MailItem)
                WriteToLog("Rename", "Active Inline Response ")
                If Not activeInlineResponse Is Nothing Then
                    inspector = activeInlineResponse.GetInspector
                    olMailItem = activeInlineResponse
                End If
            Else
                olApp = m_engine.olApp
                inspector = olApp.ActiveInspector()
                Dim miCurrentItem As MailItem = CType(inspector.CurrentItem, MailItem)
                If Not miCurrentItem Is Nothing Then
                    WriteToLog("Rename", "Active Inspector")
                    olMailItem = miCurrentItem
                End If
            End If
        End If
        Dim Attachments As Attachments = olMailItem.Attachments
        WriteToLog("Rename", "Attachment count: " & Attachments.Count)
        Dim tcount As Integer = Attachments.Count
        ln = 6
        ' An item with no attachments skips all the work, even when a selection was passed.
        If tcount > 0 Then
            renameAttachmentWanted = renameAllWanted
            Dim ind As Integer
            Dim newAttachmentName As String
            Dim olAttachment As Attachment
            Dim attachmentPath As String

            If Not attachmentSelections Is Nothing Then
                ' With a selection, its count drives the loop, and the indices refer into the
                ' selection, not into the mail's Attachments.
                tcount = attachmentSelections.Count
                WriteToLog("Rename", "Renaming " & tcount & " selected attachments")
            Else
                If renameAllWanted Then
                    WriteToLog("Rename", "Renaming all attachments")
                Else
                    AttachmentName = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "AttachmentName", "")
                    WriteToLog("Rename", "Renaming a single attachment, looking for " & AttachmentName)
                End If

            End If
            ' Counting down keeps the lower indices valid while items are deleted and new ones are
            ' appended. Example: for attachments A, B and C, index 3 turns the list into A, B, C'.
            ' Index 2 gives A, C', B'. Index 1 gives C', B', A'. Each original is visited exactly
            ' once.
            For ind = tcount To 1 Step -1
                If Not attachmentSelections Is Nothing Then
                    olAttachment = attachmentSelections(ind)
                Else
                    olAttachment = Attachments(ind)
                End If
                ' A hidden attachment skips the rest of the loop body, including the exceptions
                ' check and the prompt.
                Dim hidden As Boolean = IsAttachmentHidden(olMailItem, olAttachment)

                ' Reset for each attachment, so the value set before the loop never carries into a
                ' decision.
                renameAttachmentWanted = False
                If Not hidden Then
                    If Not attachmentSelections Is Nothing Then
                        renameAttachmentWanted = True

                    Else
                        If renameAllWanted Then
                            renameAttachmentWanted = True
                        Else
                            If olAttachment.FileName = AttachmentName Then
                                renameAttachmentWanted = True
                            End If
                        End If
                    End If

                    Dim fn As String = olAttachment.FileName
                    Dim exceptList As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "ExceptionsList", "")
                    If exceptList <> "" Then
                        ' Any nonzero result from YSUtil_Compare of the file name against
                        ' ExceptionsList vetoes the rename, even for a selected attachment.
                        If CYSUtil.YSUtil_Compare(fn, exceptList) <> 0 Then renameAttachmentWanted = False
                    End If

                    If renameAttachmentWanted Then
                        ' The suggested name comes from the shared formatter, using renameFormat
                        ' with this mail and attachment.
                        newAttachmentName = RenameAttachmentsShared.GlobalShared.FetchNewAttachmentName(olMailItem, olAttachment, renameFormat)
                        ' Checks the original name's extension in lower case, so Report.MSG also
                        ' gives .msg and is refused with a message instead of being renamed.
                        Dim fileExt As String = LCase(System.IO.Path.GetExtension(fn))
                        If fileExt = ".msg" Then
                            WriteToLog("Rename", "MSG renaming is not supported " & olAttachment.FileName & " to " & fn)
                            MessageBox.Show("MSG file renaming is not supported", "Rename Attachments", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Else
                            If promptWanted Then
                                WriteToLog("Rename", "Suggesting filename (for " & olAttachment.FileName & "): " & newAttachmentName)
                                Dim lockFilenameExtension As Boolean = CBool(
                            GetSetting(CYSUtil.YSUtil_GetAppTitle(), "RenameAttachments", "LockFilenameExtension", False))

                                ' With the extension locked, a dialog edits the name. Any result
                                ' other than OK keeps the original name, and the attachment is
                                ' still re-added under that name.
                                If lockFilenameExtension Then
                                    Dim pfe As frmExtensionLock = New frmExtensionLock
                                    pfe.Filename = newAttachmentName
                                    pfe.OriginalFilename = olAttachment.FileName
                                    Dim response As DialogResult = pfe.ShowDialog()
                                    If response = DialogResult.OK Then
                                        newAttachmentName = pfe.Filename
                                    Else
                                        newAttachmentName = olAttachment.FileName
                                    End If
                                    ' The dialog is disposed once its name has been read. Each
                                    ' attachment opens a new one.
                                    pfe.Dispose()
                                Else
                                    newAttachmentName = InputBox("Original Name: " & olAttachment.FileName & vbCrLf &
                                "New Filename: ", "Rename Attachments Add-In", newAttachmentName)
                                    ' InputBox returns an empty string on Cancel, so cancelling or
                                    ' clearing the box keeps the original name.
                                    If newAttachmentName = "" Then
                                        newAttachmentName = olAttachment.FileName
                                    End If
                                End If
                            End If

                            WriteToLog("Rename", "Renaming " & olAttachment.FileName & " to " & newAttachmentName)


                            ln = 8
                            ' GetFileName drops any folder part the user typed, so an entry like
                            ' sub\Report.pdf is saved as Report.pdf in the temp folder.
                            attachmentPath = CYSUtil.YSUtil_GetUserTempFolder(False) & System.IO.Path.GetFileName(newAttachmentName)
                            ln = 12
                            WriteToLog("Rename", "Renaming " & olAttachment.FileName & " to " & attachmentPath)
                            ln = 14
                            ' Saving must come before Delete, because the attachment's content is
                            ' gone once it is deleted.
                            olAttachment.SaveAsFile(attachmentPath)
                            ln = 16
                            olAttachment.Delete()
                            ln = 18
                            ' Adds the file to the mail's own collection. With the backward loop,
                            ' the appended attachment is never visited again.
                            olMailItem.Attachments.Add(attachmentPath)
                            ln = 20
                            ' A failure to remove the temp copy is ignored so it does not stop the
                            ' remaining attachments. Normal error handling resumes right after.
                            On Error Resume Next
                            ln = 20
                            File.Delete(attachmentPath)
                            On Error GoTo HandleError
                        End If

                        ' In single-name mode the loop ends after the first matching attachment.
                        If Not renameAllWanted And attachmentSelections Is Nothing Then
                            olAttachment = Nothing
                            Exit For
                        End If
                    End If
                End If
                olAttachment = Nothing
            Next
        End If

        Attachments = Nothing
        Exit Function


HandleError:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & ln & ".  Reason: " & Err().Description, , "RenameAttachments.Rename")
    End Function

    Private Function ReplaceAttachments(ByVal myRDOEmail As Redemption.RDOMail, ByVal filePath As String) As Boolean
        Dim Attachments As Redemption.RDOAttachments = myRDOEmail.Attachments
        Attachments.Add(filePath)
    End Function

    Private Function ReplaceAttachments(ByVal olEmail As MailItem, ByVal filePath As String) As Boolean
        If My.Computer.FileSystem.FileExists(filePath) Then
            WriteToLog("ReplaceAttachments", "Adding: " & filePath)
        Else
            WriteToLog("ReplaceAttachments", "Missing: " & filePath)
        End If
        Dim Attachments As Attachments = olEmail.Attachments
        Attachments.Add(filePath)
    End Function

    ''' <summary>
    ''' Treats an attachment as hidden when its content id appears in the HTML body, as with inline
    ''' images, or when its hidden property reads true. A failed read leaves the result False. Any
    ''' other error shows a message and returns False.
    ''' </summary>
    Private Function IsAttachmentHidden(ByVal olMailItem As MailItem, ByVal olAttachment As Attachment) As Boolean
        Dim contentIdPropTag = "http://schemas.microsoft.com/mapi/proptag/0x3712001F"
        Dim isHiddenPropTag = "http://schemas.microsoft.com/mapi/proptag/0x7FFE000B"

        On Error GoTo HandleError
        WriteToLog("IsAttachmentHidden", "Checking: " & olAttachment.FileName)
        Dim retVal As Boolean
        Dim htmlBody As String = olMailItem.HTMLBody
        Dim propAccessor As PropertyAccessor = olAttachment.PropertyAccessor
        ' An attachment without a content id fails this read. cid then stays empty and the
        ' attachment is not embedded.
        On Error Resume Next
        Dim cid As String = propAccessor.GetProperty(contentIdPropTag)
        On Error GoTo HandleError
        ' Example: for content id image001 and a body containing cid:image001, the attachment
        ' counts as hidden and the second property is not read.
        If cid <> "" Then
            If htmlBody.Contains(cid) = True Then
                retVal = True
            End If
        End If

        If retVal = False Then
            On Error Resume Next
            ' If this read fails, the assignment is skipped and retVal stays False.
            retVal = propAccessor.GetProperty(isHiddenPropTag)
            On Error GoTo HandleError
        End If
        WriteToLog("IsAttachmentHidden", "isHidden: " & retVal)
        IsAttachmentHidden = retVal
        Exit Function

HandleError:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err().Description, , "RenameAttachments.IsAttachmentHidden")
    End Function

    ''' <summary>
    ''' Sends log lines through the engine, tagged with this module. It needs m_engine to be set.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        m_engine.WriteToLog(Me, functionName, msg)
    End Sub

End Class
