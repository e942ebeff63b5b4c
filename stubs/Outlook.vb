' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook). Outlook is the host program
' and can't be had here, so this plain stand-in keeps mails in memory: attachments hold real bytes, one
' explorer and one inspector can be active. Collections are 1-based, as Outlook's are. It has only the
' members that the add-in calls, and what the example and tests need to build a scene.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Class Application
        Private ReadOnly m_namespace As New [NameSpace]
        Friend m_activeExplorer As Explorer
        Friend m_activeInspector As Inspector

        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return m_namespace
        End Function

        Public Function ActiveExplorer() As Explorer
            Return m_activeExplorer
        End Function

        Public Function ActiveInspector() As Inspector
            Return m_activeInspector
        End Function
    End Class

    Public Class [NameSpace]
        ''' <summary>The MAPI session that Outlook is logged on to; here a plain session object.</summary>
        Public ReadOnly Property MAPIOBJECT As New Object
    End Class

    Public Class Explorer
        Private ReadOnly m_application As Application
        Public ReadOnly Property Selection As New Selection
        Public Property ActiveInlineResponse As Object

        Public Sub New(ByVal application As Application)
            m_application = application
        End Sub

        Public Sub Activate()
            m_application.m_activeExplorer = Me
        End Sub
    End Class

    Public Class Inspector
        Private ReadOnly m_application As Application
        Public ReadOnly Property CurrentItem As Object

        Public Sub New(ByVal application As Application, ByVal item As Object)
            m_application = application
            CurrentItem = item
        End Sub

        Public Sub Activate()
            m_application.m_activeInspector = Me
        End Sub
    End Class

    ''' <summary>A 1-based, read-only list, as Outlook's collections are.</summary>
    Public MustInherit Class OneBasedList(Of T)
        Implements IEnumerable

        Protected ReadOnly m_items As New List(Of T)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return m_items(index - 1)
            End Get
        End Property
    End Class

    Public Class Selection
        Inherits OneBasedList(Of Object)

        Public Sub Add(ByVal item As Object)
            m_items.Add(item)
        End Sub
    End Class

    Public Class AttachmentSelection
        Inherits OneBasedList(Of Attachment)

        Public Sub New(ByVal ParamArray attachments As Attachment())
            m_items.AddRange(attachments)
        End Sub
    End Class

    Public Class MailItem
        Public ReadOnly Property Attachments As New Attachments
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor
        Public Property Subject As String = ""
        Public Property HTMLBody As String = ""
        ''' <summary>Outlook's "no date" is 1 January 4501, as on a mail not yet received.</summary>
        Public Property ReceivedTime As Date = #1/1/4501#
        Public Property SentOn As Date = #1/1/4501#
        Public Property SenderName As String = ""
        ''' <summary>"SMTP", or "EX" for an Exchange sender whose address is an Exchange DN.</summary>
        Public Property SenderEmailType As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property [To] As String = ""
        Public Property EntryID As String = Guid.NewGuid().ToString("N")

        Public ReadOnly Property GetInspector As Inspector
            Get
                Return New Inspector(Nothing, Me)
            End Get
        End Property
    End Class

    Public Class Attachments
        Inherits OneBasedList(Of Attachment)

        ''' <summary>Reads the file and appends it under the file's own name.</summary>
        Public Function Add(ByVal source As Object) As Attachment
            Dim result As New Attachment(Me, Path.GetFileName(CStr(source)), File.ReadAllBytes(CStr(source)))
            m_items.Add(result)
            Return result
        End Function

        Friend Sub Remove(ByVal attachment As Attachment)
            m_items.Remove(attachment)
        End Sub
    End Class

    Public Class Attachment
        Private ReadOnly m_parent As Attachments
        Private ReadOnly m_content As Byte()
        Public ReadOnly Property FileName As String
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor

        Friend Sub New(ByVal parent As Attachments, ByVal fileName As String, ByVal content As Byte())
            m_parent = parent
            Me.FileName = fileName
            m_content = content
        End Sub

        Public Sub SaveAsFile(ByVal path As String)
            File.WriteAllBytes(path, m_content)
        End Sub

        Public Sub Delete()
            m_parent.Remove(Me)
        End Sub
    End Class

    ''' <summary>MAPI properties by schema name. As in Outlook, reading one that was never set raises an error.</summary>
    Public Class PropertyAccessor
        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Function GetProperty(ByVal schemaName As String) As Object
            If Not m_values.ContainsKey(schemaName) Then Throw New COMException("The property """ & schemaName & """ is unknown or cannot be found.")
            Return m_values(schemaName)
        End Function

        ''' <summary>The property's value, or Nothing when it was never set, as Redemption's Fields reads it.</summary>
        Friend Function Find(ByVal schemaName As String) As Object
            Dim value As Object = Nothing
            m_values.TryGetValue(schemaName, value)
            Return value
        End Function

        Public Sub SetProperty(ByVal schemaName As String, ByVal value As Object)
            m_values(schemaName) = value
        End Sub
    End Class

End Namespace
