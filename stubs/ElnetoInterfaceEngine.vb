' Stand-in for the suite's engine (ElnetoInterfaceEngine), the host program that loads the add-in and
' can't be had here: its API as the add-in calls it, and CEngineStandIn, a plain engine that records what
' a module asks of it so that it can be read back.
Imports ElnetoShared
Imports Microsoft.Office.Interop.Outlook

Namespace ElnetoInterfaceEngine

    Public Class EventSelectors
        Public Enum EventSelectorType
            etActionExecute
            etByClass
            etOthers
        End Enum
    End Class

    Namespace HookLibrary
        Public Class KeyStroke
        End Class
    End Namespace

    ''' <summary>What the engine calls on a module it has loaded.</summary>
    Public Interface IModuleAPI
        ReadOnly Property Key As String
        ReadOnly Property RegistryName As String
        ReadOnly Property FriendlyName As String
        ReadOnly Property User As String
        ReadOnly Property Version As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef eventSelector As EventSelectors.EventSelectorType, ByRef item As Object,
                             ByRef Cancel As Boolean, ByRef itemParentEntryId As String,
                             ByRef itemParentFolderId As String) As Integer
    End Interface

    ''' <summary>What a module calls on the engine.</summary>
    Public Interface IEngineAPI
        ReadOnly Property olApp As Application
        Sub YSAddButtonExplorer(ByVal theModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal toolTip As String,
                                ByVal beginGroup As Boolean, ByVal explorer As Explorer, ByVal tag As String, ByVal caption As String)
        Sub YSAddButtonInspector(ByVal theModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal toolTip As String,
                                 ByVal beginGroup As Boolean, ByVal inspector As Inspector, ByVal tag As String, ByVal caption As String)
        Sub YSSubscribeToItemEvent(ByVal theModule As IModuleAPI, ByVal eventSelector As EventSelectors.EventSelectorType,
                                   ByVal folderEntryId As String, ByVal folderStoreId As String)
        Function YSSubscribeToMultipleItemEvents(ByVal theModule As IModuleAPI, ByVal eventSelector As EventSelectors.EventSelectorType,
                                                 ByVal settingsAppName As String, ByVal settingsSection As String) As Integer
        Sub YSSendMessageToModule(ByVal moduleName As String, ByVal message As String)
        Sub WriteToLog(ByVal theModule As IModuleAPI, ByVal functionName As String, ByVal message As String)
    End Interface

    ''' <summary>
    ''' A plain engine: it records the buttons ("Explorer 1", "Inspector 2", ...), the event subscriptions
    ''' and the messages sent to other modules ("EngineQueue: ..."), and writes log lines through CLog.
    ''' </summary>
    Public Class CEngineStandIn
        Implements IEngineAPI

        Public ReadOnly Property olApp As Application Implements IEngineAPI.olApp
        Public ReadOnly Property Buttons As New List(Of String)
        Public ReadOnly Property Subscriptions As New List(Of EventSelectors.EventSelectorType)
        Public ReadOnly Property Messages As New List(Of String)
        ''' <summary>What YSSubscribeToMultipleItemEvents answers.</summary>
        Public Property SubscribeResult As Integer

        Public Sub New(ByVal application As Application)
            olApp = application
        End Sub

        Public Sub YSAddButtonExplorer(ByVal theModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal toolTip As String,
                                       ByVal beginGroup As Boolean, ByVal explorer As Explorer, ByVal tag As String, ByVal caption As String) Implements IEngineAPI.YSAddButtonExplorer
            Buttons.Add("Explorer " & buttonId)
        End Sub

        Public Sub YSAddButtonInspector(ByVal theModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal toolTip As String,
                                        ByVal beginGroup As Boolean, ByVal inspector As Inspector, ByVal tag As String, ByVal caption As String) Implements IEngineAPI.YSAddButtonInspector
            Buttons.Add("Inspector " & buttonId)
        End Sub

        Public Sub YSSubscribeToItemEvent(ByVal theModule As IModuleAPI, ByVal eventSelector As EventSelectors.EventSelectorType,
                                          ByVal folderEntryId As String, ByVal folderStoreId As String) Implements IEngineAPI.YSSubscribeToItemEvent
            Subscriptions.Add(eventSelector)
        End Sub

        Public Function YSSubscribeToMultipleItemEvents(ByVal theModule As IModuleAPI, ByVal eventSelector As EventSelectors.EventSelectorType,
                                                        ByVal settingsAppName As String, ByVal settingsSection As String) As Integer Implements IEngineAPI.YSSubscribeToMultipleItemEvents
            Subscriptions.Add(eventSelector)
            Return SubscribeResult
        End Function

        Public Sub YSSendMessageToModule(ByVal moduleName As String, ByVal message As String) Implements IEngineAPI.YSSendMessageToModule
            Messages.Add(moduleName & ": " & message)
        End Sub

        Public Sub WriteToLog(ByVal theModule As IModuleAPI, ByVal functionName As String, ByVal message As String) Implements IEngineAPI.WriteToLog
            Dim log As New CLog
            log.SaveMessage(theModule.RegistryName, functionName, message)
        End Sub
    End Class

End Namespace
