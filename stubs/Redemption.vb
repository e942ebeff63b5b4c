' Stand-in for the Redemption library (a third-party wrapper over Extended MAPI), which can't be had here.
' It reads what it wraps from the Outlook stand-in's mails. The add-in makes its objects with
' CreateObject, which finds these classes by their ProgId attributes.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    <ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession
        Public Property MAPIOBJECT As Object
    End Class

    <ProgId("SSOutlook.SSSafeMailItem")>
    Public Class SafeMailItem
        Public Const PR_SENDER_EMAIL_ADDRESS As Integer = &HC1F001F
        Public Const PR_SENDER_SMTP_ADDRESS As Integer = &H5D01001F

        ''' <summary>The wrapped Outlook mail.</summary>
        Public Property Item As Object

        Private ReadOnly Property Mail As MailItem
            Get
                Return CType(Item, MailItem)
            End Get
        End Property

        Public ReadOnly Property [To] As String
            Get
                Return Mail.To
            End Get
        End Property

        ''' <summary>The sender's address entry; Nothing when the mail has no sender address.</summary>
        Public ReadOnly Property Sender As AddressEntry
            Get
                If Mail.SenderEmailAddress = "" Then Return Nothing
                Dim smtpAddress As Object = Mail.SenderEmailAddress
                If Mail.SenderEmailType = "EX" Then smtpAddress = Fields(PR_SENDER_SMTP_ADDRESS)
                Return New AddressEntry(Mail.SenderEmailType, smtpAddress)
            End Get
        End Property

        ''' <summary>A MAPI property of the wrapped mail by its property tag.</summary>
        Public ReadOnly Property Fields(ByVal propTag As Integer) As Object
            Get
                If propTag = PR_SENDER_EMAIL_ADDRESS Then Return Mail.SenderEmailAddress
                Return Mail.PropertyAccessor.Find("http://schemas.microsoft.com/mapi/proptag/0x" & propTag.ToString("X8"))
            End Get
        End Property
    End Class

    Public Class AddressEntry
        Public Const PR_SMTP_ADDRESS As Integer = &H39FE001F
        Private ReadOnly m_smtpAddress As Object

        Public ReadOnly Property Type As String

        Friend Sub New(ByVal type As String, ByVal smtpAddress As Object)
            Me.Type = type
            m_smtpAddress = smtpAddress
        End Sub

        Public ReadOnly Property Fields(ByVal propTag As Integer) As Object
            Get
                If propTag = PR_SMTP_ADDRESS Then Return m_smtpAddress
                Return Nothing
            End Get
        End Property
    End Class

    Public Class RDOMail
        Public ReadOnly Property Attachments As RDOAttachments

        Friend Sub New(ByVal mail As MailItem)
            Attachments = New RDOAttachments(mail.Attachments)
        End Sub
    End Class

    Public Class RDOAttachments
        Private ReadOnly m_attachments As Attachments

        Friend Sub New(ByVal attachments As Attachments)
            m_attachments = attachments
        End Sub

        Public Function Add(ByVal source As Object) As Attachment
            Return m_attachments.Add(source)
        End Function
    End Class

End Namespace
