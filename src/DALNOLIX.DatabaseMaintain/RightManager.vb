' Grants or denies a Windows account rights on a file or folder: each method reads the item's
' access control list, adds one rule and writes the list back. Both methods are shared and keep no
' state.
Imports System
Imports System.IO
Imports System.Security.AccessControl
Public Class RightManager
    ''''' <summary>
    ''''' 增加文件的访问权限
    ''''' </summary>
    ''''' <param name="fileName">文件的全名</param>
    ''''' <param name="account">拥有权限的帐号</param>
    ''''' <param name="rights">权限的类型</param>
    ''''' <param name="controlType">是允许还是拒绝</param>
    Public Shared Sub AddFileSecurity(ByVal fileName As String, _
     ByVal account As String, ByVal rights As FileSystemRights, _
     ByVal controlType As AccessControlType)
        Dim fileSecurity As FileSecurity = File.GetAccessControl(fileName)
        ' The rule lives only in this copy until SetAccessControl writes it back to the file.
        fileSecurity.AddAccessRule(New _
         FileSystemAccessRule(account, rights, _
         controlType))
        File.SetAccessControl(fileName, fileSecurity)
    End Sub

    ''''' <summary>
    ''''' 增加文件夹的访问权限
    ''''' </summary>
    ''''' <param name="pDirectoryName">文件夹全名</param>
    ''''' <param name="account">拥有权限的帐号</param>
    ''''' <param name="rights">权限的类型</param>
    ''''' <param name="controlType">是允许还是拒绝</param>
    Public Shared Sub AddDirectorySecurity(ByVal pDirectoryName As String, _
     ByVal account As String, ByVal rights As FileSystemRights, _
     ByVal controlType As AccessControlType)
        Dim directorySecurity As DirectorySecurity = _
         Directory.GetAccessControl(pDirectoryName)
        ' Built without inheritance flags, the rule covers the folder itself, not the files or
        ' subfolders inside it.
        directorySecurity.AddAccessRule(New _
         FileSystemAccessRule(account, rights, _
         controlType))
        Directory.SetAccessControl(pDirectoryName, _
         directorySecurity)
    End Sub
End Class
