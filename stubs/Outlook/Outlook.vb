' Stand-in for the Outlook interop assembly: only the members that LicenseControl calls.
Namespace Microsoft.Office.Interop.Outlook
    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

    Public Interface Application
        Function CreateItem(ByVal ItemType As OlItemType) As Object
        Function ActiveWindow() As Object
        Function GetNamespace(ByVal Type As String) As [NameSpace]
    End Interface

    Public Interface [NameSpace]
        Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
    End Interface

    Public Interface MAPIFolder
        Sub Display()
    End Interface

    Public Interface _MailItem
        Property [To] As String
        Property Subject As String
        Property Body As String
        Sub Save()
        Sub Display(Optional ByVal Modal As Object = Nothing)
    End Interface

    ''' <summary>
    ''' Unlike the interop MailItem, it inherits _MailItem alone, without the item events interface.
    ''' </summary>
    Public Interface MailItem
        Inherits _MailItem
    End Interface
End Namespace
