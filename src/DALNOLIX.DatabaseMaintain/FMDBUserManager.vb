' Shows the database's user accounts in a list and lets the operator add a user, delete the
' selected one or change its password. Each action goes through SQLUserManager with the stored
' connection string. run reloads the accounts, rebuilds the list items and sets the buttons, in
' that order. mCurrentItem holds the selection shared by the click handlers. Adding and deleting
' call run again afterwards, even when the call fails.
Imports DevComponents.DotNetBar
Imports Mana.DBProxy.DBArmor
Imports Mana.DBProxy.DBManager
Public Class FMDBUserManager
    Public Property mConnectionString As String
    Private Property mLoad As Boolean
    Private Property mUserList As DBList(Of ETDatabasePrincipals)
    Private Property mCurrentItem As BaseItem
    ''' <summary>
    ''' loadUser must come first because showUser reads mUserList, and checkControl comes last
    ''' because it depends on the mCurrentItem that showUser sets.
    ''' </summary>
    Public Sub run()
        loadUser()
        showUser()
        checkControl()
    End Sub
    ''' <summary>
    ''' Delete and change-password need a selected user, so both stay disabled while nothing is
    ''' selected.
    ''' </summary>
    Private Sub checkControl()
        If mCurrentItem Is Nothing Then
            xDele.Enabled = False
            xModifyPWD.Enabled = False
        Else
            xDele.Enabled = True
            xModifyPWD.Enabled = True
        End If
    End Sub
    Private Sub loadUser()
        Using da As New DADatabasePrincipals(mConnectionString)
            mUserList = da.getUserAccount()
        End Using
    End Sub
    Private Sub showUser()
        xUser.Items.Clear()
        If mUserList.Count > 0 Then
            For Each obj As ETDatabasePrincipals In mUserList
                ' The account object goes in Tag so the handlers can get the user name back from
                ' the clicked item.
                Dim itm As BaseItem = xUser.AddItem(obj.name)
                itm.Tag = obj
                AddHandler itm.Click, AddressOf user_click
            Next
            If xUser.Items.Count > 0 Then
                ' After each rebuild the last item becomes the selection; RaiseClick sends it
                ' through user_click as well.
                mCurrentItem = xUser.Items(xUser.Items.Count - 1)
                mCurrentItem.RaiseClick()
            Else
                mCurrentItem = Nothing
            End If
        Else
            mCurrentItem = Nothing
        End If
    End Sub

    Private Sub FMDBUserManager_Load(sender As Object, e As EventArgs) Handles Me.Load
        run()
        mLoad = True
    End Sub

    Private Sub user_click(sender As System.Object, e As System.EventArgs)
        Try
            Dim itm As BaseItem = sender
            If itm Is Nothing Then Exit Sub
            ' Only items that carry an account object can become the selection.
            If itm.Tag Is Nothing Then Exit Sub
            mCurrentItem = itm
        Catch ex As Exception

        End Try

    End Sub

    Private Sub xAddUser_Click(sender As Object, e As EventArgs) Handles xAddUser.Click
        Using afrm As New FMAddUser
            afrm.ShowDialog()
            If afrm.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim name As String = afrm.mUserName
                Dim pwd As String = afrm.mPassword
                Try
                    Dim sqlman As New SQLUserManager(mConnectionString)
                    sqlman.addSQLUser(name, pwd)
                Catch ex As Exception
                    MsgBox(ex.Message)
                Finally
                    ' This is in Finally, so the list is rebuilt from the database whether or not
                    ' the add succeeded.
                    run()
                    xUser.Refresh()
                End Try
            End If
        End Using
    End Sub

    Private Sub xDele_Click(sender As Object, e As EventArgs) Handles xDele.Click
        If mCurrentItem Is Nothing Then Exit Sub
        Dim u As ETDatabasePrincipals = mCurrentItem.Tag
        If u Is Nothing Then Exit Sub
        ' Any answer other than No goes ahead with the removal.
        If MsgBox("确定要删除用户" & u.name & "吗？", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        Try
            Dim sqlman As New SQLUserManager(mConnectionString)
            sqlman.removeSQLUser(u.name)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            run()
            xUser.Refresh()
        End Try

    End Sub

    Private Sub xModifyPWD_Click(sender As Object, e As EventArgs) Handles xModifyPWD.Click
            If mCurrentItem Is Nothing Then Exit Sub
            Dim u As ETDatabasePrincipals = mCurrentItem.Tag
            If u Is Nothing Then Exit Sub
            Using ff As New DALNOLIX.DatabaseMaintain.FMModifyPassword
                ff.ShowDialog()
                If ff.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim oldPWD As String = ff.mOldPassword
                    Dim pwd As String = ff.mPassword
                    Try
                        Dim sqlman As New SQLUserManager(mConnectionString)
                        ' Both the old and the new password are passed; the list is not reloaded
                        ' because user names do not change.
                        sqlman.modifySQLUserPassword(u.name, oldPWD, pwd)
                    Catch ex As Exception
                        MsgBox("无法修改密码：" & vbNewLine & ex.Message)
                    End Try

                End If
            End Using
    End Sub
End Class
