' Stand-in for the suite's shared library (ElnetoShared), which can't be had here: the helpers that the
' add-in calls, each doing its work for real. Settings are VB settings under the app title, the suite's
' own under the section "ElnetoSoftware".
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports C1.Win.C1Input

Namespace ElnetoShared

    Public Module CYSUtil
        Private Const m_suiteSection As String = "ElnetoSoftware"

        ''' <summary>
        ''' The licensee named by the suite's volume licences. This stand-in has no licence to find, so
        ''' it always answers "".
        ''' </summary>
        Public Function YSUtil_GetUserNameFromVolumeLicenses() As String
            Return ""
        End Function

        Public Function YSUtil_GetAppTitle() As String
            Return "Elneto Software"
        End Function

        ''' <summary>The app-data folder, ending in a separator: the AppDataFolder setting, else the user's.</summary>
        Public Function YSUtil_GetAppDataFolder(ByVal createFolder As Boolean) As String
            Dim folder As String = GetSetting(YSUtil_GetAppTitle(), m_suiteSection, "AppDataFolder",
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Elneto Software") & Path.DirectorySeparatorChar)
            If createFolder Then Directory.CreateDirectory(folder)
            Return folder
        End Function

        Public Function YSUtil_GetUserTempFolder(ByVal createFolder As Boolean) As String
            Dim folder As String = Path.GetTempPath()
            If createFolder Then Directory.CreateDirectory(folder)
            Return folder
        End Function

        Friend Function LogFilePathName() As String
            Return GetSetting(YSUtil_GetAppTitle(), m_suiteSection, "LogFilePathName", YSUtil_GetAppDataFolder(False) & "ElnetoSoftwareLog.txt")
        End Function

        ''' <summary>
        ''' Loads a module's strings from "section.lng" in the app-data folder, one "index=text" a line.
        ''' Without that file the strings are empty.
        ''' </summary>
        Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Dictionary(Of String, String), ByVal section As String)
            strings = New Dictionary(Of String, String)
            Dim languageFile As String = YSUtil_GetAppDataFolder(False) & section & ".lng"
            If Not File.Exists(languageFile) Then Return
            For Each line As String In File.ReadAllLines(languageFile)
                Dim parts As String() = line.Split({"="c}, 2)
                If parts.Length = 2 Then strings(parts(0).Trim()) = parts(1)
            Next
        End Sub

        Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Collection, ByVal section As String)
            Dim loaded As Dictionary(Of String, String) = Nothing
            YSUtil_LoadLanguageStrings(loaded, section)
            strings = New Collection
            For Each pair As KeyValuePair(Of String, String) In loaded
                strings.Add(pair.Value, pair.Key)
            Next
        End Sub

        ''' <summary>The string with that index, or "" when there is none.</summary>
        Public Function YSUtil_GetHelpForControl(ByVal strings As Collection, ByVal index As Integer) As String
            If strings Is Nothing OrElse Not strings.Contains(CStr(index)) Then Return ""
            Return CStr(strings(CStr(index)))
        End Function

        Public Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                      Optional ByVal title As String = "") As MsgBoxResult
            Return MsgBox(prompt, buttons, title)
        End Function

        Public Function OutlookTypeName(ByVal item As Object) As String
            Return TypeName(item)
        End Function

        Public Sub YSUtil_DestroyComObject(ByRef item As Object)
            If item IsNot Nothing AndAlso Marshal.IsComObject(item) Then Marshal.FinalReleaseComObject(item)
            item = Nothing
        End Sub

        ''' <summary>
        ''' Compares a file name with a list of names separated by ";" or ",", each of which may hold the
        ''' wildcards * and ?, ignoring case. Non-zero when the name matches an entry.
        ''' </summary>
        Public Function YSUtil_Compare(ByVal fileName As String, ByVal nameList As String) As Integer
            For Each entry As String In nameList.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If LCase(fileName) Like LCase(Trim(entry)) Then Return 1
            Next
            Return 0
        End Function

        Public Function YSUtil_GetMD5FromStringConvertToGUID(ByVal text As String) As Guid
            Using md5Hash As MD5 = MD5.Create()
                Return New Guid(md5Hash.ComputeHash(Encoding.UTF8.GetBytes(text)))
            End Using
        End Function

        ''' <summary>Drops the characters that a Windows file name may not hold.</summary>
        Public Function YSUtil_MakeValidFileName(ByVal name As String) As String
            Dim result As New StringBuilder
            For Each c As Char In name
                If AscW(c) >= 32 AndAlso "<>:""/\|?*".IndexOf(c) < 0 Then result.Append(c)
            Next
            Return result.ToString()
        End Function

        ''' <summary>Gives the form's buttons the suite's visual style.</summary>
        Public Sub YSUtil_SetTheme(ByVal form As Form)
            For Each control As Control In form.Controls
                If TypeOf control Is C1Button Then CType(control, C1Button).VisualStyleBaseStyle = VisualStyle.Office2007Blue
            Next
        End Sub

        Public Sub YSUtil_CenterForm(ByVal form As Form)
            form.StartPosition = FormStartPosition.CenterScreen
        End Sub
    End Module

    ''' <summary>Appends lines to the suite's log file (the LogFilePathName setting).</summary>
    Public Class CLog
        Public Sub SaveMessage(ByVal moduleName As String, ByVal functionName As String, ByVal message As String,
                               Optional ByVal isError As Boolean = False)
            Dim logFile As String = LogFilePathName()
            Directory.CreateDirectory(Path.GetDirectoryName(logFile))
            File.AppendAllText(logFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & If(isError, " ERROR ", " ") &
                               moduleName & "." & functionName & ": " & message & Environment.NewLine)
        End Sub
    End Class

    ''' <summary>The names of the files in FolderName that match FileNameMask, indexed from 0.</summary>
    Public Class CFileList
        Private m_folderName As String
        Private m_files As String() = {}

        Public Property FileNameMask As String = "*.*"

        ''' <summary>Setting it lists the folder's files, so that deleting them does not shift the list.</summary>
        Public Property FolderName As String
            Get
                Return m_folderName
            End Get
            Set(ByVal value As String)
                m_folderName = value
                m_files = Directory.GetFiles(value, FileNameMask).Select(Function(f) Path.GetFileName(f)).ToArray()
            End Set
        End Property

        Public ReadOnly Property FileCount As Integer
            Get
                Return m_files.Length
            End Get
        End Property

        Public ReadOnly Property FileName(ByVal index As Integer) As String
            Get
                Return m_files(index)
            End Get
        End Property
    End Class

    ''' <summary>Addresses read from the MAPI properties of Redemption's objects.</summary>
    Public Class CExtendedMAPIProperties
        ''' <summary>The SMTP address of an address entry, such as an Exchange sender's.</summary>
        Public Function GetSMTPAddress(ByVal entry As Redemption.AddressEntry) As String
            Return CStr(entry.Fields(Redemption.AddressEntry.PR_SMTP_ADDRESS))
        End Function

        Public Function GetSenderEmailAddress(ByVal mail As Redemption.SafeMailItem) As String
            Return CStr(mail.Fields(Redemption.SafeMailItem.PR_SENDER_EMAIL_ADDRESS))
        End Function
    End Class

End Namespace
