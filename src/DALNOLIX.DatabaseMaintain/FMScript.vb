Imports System.Data.SqlClient
Imports Mana.DBProxy
Imports Mana.ShareModel
Imports Mana.Encrypt

''' <summary>
''' Lists the encrypted SQL scripts (.eds files) in the Scripts folder beside the application as
''' ribbon items, decrypts the selected one with DES into xScriptText, and runs or only parses it on
''' a background worker. Selecting an item loads its text and enables Execute and Parse. Either
''' button disables the controls and hands the text and a parse flag to the worker, and the
''' completion handler re-enables them. executeSqlString reads mConnectionString and mDatabaseInfo,
''' so both must be set before a run. A normally hidden Encrypt button overwrites a chosen plain
''' file in place, using the same key and IV that item_Click decrypts with.
''' </summary>
Public Class FMScript
    Public Property mDatabaseInfo As DatabaseInfo
    Public mConnectionString As String
    Private _FileInfo As System.IO.FileInfo
    ''' <summary>
    ''' Command timeout in seconds, read by executeSqlString at each run; it stays at 600 until the
    ''' slider changes it.
    ''' </summary>
    Private _CommandTimeout As Integer = 600
    Private Sub FMScript_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.xEncrypt.Visible = False
        loadSelect()
    End Sub
    ''' <summary>
    ''' Adds one item per .eds file, matching the extension case-insensitively, and keeps each
    ''' FileInfo in the item's Tag. If the folder is missing, no items are added and the Execute and
    ''' Parse buttons keep their designer state.
    ''' </summary>
    Private Sub loadSelect()
        Dim vPath = My.Application.Info.DirectoryPath & "\Scripts"
        Dim vFileInfo As System.IO.FileInfo
        Dim vButtonItem As DevComponents.DotNetBar.BaseItem
        If My.Computer.FileSystem.DirectoryExists(vPath) Then
            For Each vF In My.Computer.FileSystem.GetFiles(vPath)
                vFileInfo = New System.IO.FileInfo(vF)
                If String.Compare(vFileInfo.Extension, ".eds", True) = 0 Then
                    ' Every occurrence of the extension text is removed from the name, so
                    ' "init.eds" shows as "init".
                    vButtonItem = Me.xScriptItems.AddItem(vFileInfo.Name.Replace(vFileInfo.Extension, ""))
                    vButtonItem.Tag = vFileInfo
                    AddHandler vButtonItem.Click, AddressOf item_Click
                End If
            Next
            If (Me.xScriptItems.Items.Count > 0) Then
                ' Raising the first item's click runs item_Click, so the first script is loaded as
                ' soon as the form opens.
                Me.xScriptItems.Items(0).RaiseClick()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both buttons end up disabled unless pIsChange is true and the text box is non-empty.
    ''' </summary>
    Private Sub checkControl(ByVal pIsChange As Boolean)
        Me.xExecute.Enabled = False
        Me.xParse.Enabled = False
        If pIsChange AndAlso (Me.xScriptText.TextLength > 0) Then
            Me.xExecute.Enabled = True
            Me.xParse.Enabled = True
        End If
    End Sub
    Private Sub item_Click(sender As Object, e As System.EventArgs)

        If sender Is Nothing Then Exit Sub

        _FileInfo = CType(CType(sender, DevComponents.DotNetBar.BaseItem).Tag, System.IO.FileInfo)
        If _FileInfo IsNot Nothing Then
            Try
                Using vStreamReader = _FileInfo.OpenText
                    Dim vM = New MESymmetric(MESymmetric.MEEncryptionType.Des)
                    vM.KeyBase64 = "SCRIPT_KEY_PLACEHOLDER"
                    vM.IVBase64 = "SCRIPT_IV_PLACEHOLDER"
                    ' The entire file content is decrypted in one call; a FormatException thrown
                    ' while reading or decrypting is reported as an invalid script file.
                    Me.xScriptText.Text = vM.Decrypt(vStreamReader.ReadToEnd())
                    Me.xScriptText.Tag = _FileInfo
                    Call checkControl(True)
                    ' A successful load exits here, and both Catch blocks also exit, so the text
                    ' and button states are left unchanged on failure; the final
                    ' checkControl(False) runs only when the Tag holds no FileInfo.
                    Exit Sub
                End Using
            Catch vExp1 As FormatException
                MsgBox("无效的脚本文件", MsgBoxStyle.OkOnly, My.Application.Info.Title)
                Exit Sub
            Catch vExp2 As Exception
                MsgBox("无法打开脚本文件" & vExp2.Message, MsgBoxStyle.OkOnly, My.Application.Info.Title)
                Exit Sub
            End Try
        End If
        Call checkControl(False)
    End Sub
    Private Sub xExecute_Click(sender As System.Object, e As System.EventArgs) Handles xExecute.Click
        Me.xExecute.Enabled = False
        Me.xParse.Enabled = False
        Me.xSliderTimeout.Enabled = False
        ' The worker receives the text and False, meaning execute. The disabled buttons keep
        ' RunWorkerAsync from being called again while the worker is busy.
        Me.xBackgroundWorker.RunWorkerAsync(New TwoParameter(Of String, Boolean)(Me.xScriptText.Text, False))
        Me.xProgress.Visible = True
        Me.xProgress.IsRunning = True
        Me.xRibbonBar.Refresh()
    End Sub
    Private Sub xParse_Click(sender As System.Object, e As System.EventArgs) Handles xParse.Click
        Me.xExecute.Enabled = False
        Me.xParse.Enabled = False
        Me.xSliderTimeout.Enabled = False
        Me.xBackgroundWorker.RunWorkerAsync(New TwoParameter(Of String, Boolean)(Me.xScriptText.Text, True))
        Me.xProgress.Visible = True
        Me.xProgress.IsRunning = True
        Me.xRibbonBar.Refresh()
    End Sub
    ''' <summary>
    ''' Copies mConnectionString, swapping in mDatabaseInfo.mName as the catalog. It returns Success
    ''' with the affected-record count as text, or Fail with the exception message.
    ''' </summary>
    Private Function executeSqlString(ByVal pSql As String, Optional ByVal pOnlyParse As Boolean = False) As HandleResult(Of String)
        Dim vSqlBuilder = New SqlConnectionStringBuilder(mConnectionString)
        vSqlBuilder.InitialCatalog = mDatabaseInfo.mName
        Dim vResult As New HandleResult(Of String)
        Using vDBAgent As DBAgent = DBAgentFactory.getDBAgent(SupportDb.SqlServer)
            Try
                vDBAgent.connectionString = vSqlBuilder.ConnectionString
                vDBAgent.openConnection()
                vDBAgent.mCommandTimeout = _CommandTimeout
                If pOnlyParse Then
                    ' PARSEONLY is set on the same open connection before the script, so the
                    ' server only checks its syntax and does not run it.
                    vDBAgent.executeNonQuery("SET PARSEONLY  ON")
                End If
                vDBAgent.addSqlString(pSql)
                vDBAgent.executeSqlString(True)
                vResult.mValue = Convert.ToString(vDBAgent.affectedRecord)
                vResult.mResult = EMHandleResult.Success
            Catch vExp As Exception
                vResult.mValue = vExp.Message
                vResult.mResult = EMHandleResult.Fail
            Finally
                ' The reset runs only while the connection is still open, so an openConnection
                ' failure does not raise a second error here in Finally.
                If pOnlyParse AndAlso vDBAgent.connection.State = ConnectionState.Open Then
                    vDBAgent.executeNonQuery("SET PARSEONLY OFF")
                End If
                vDBAgent.closeConnection()
            End Try
        End Using
        Return vResult
    End Function

    Private Sub xEncrypt_Click(sender As Object, e As EventArgs) Handles xEncrypt.Click
        Me.xOpenFileDialog.InitialDirectory = My.Application.Info.DirectoryPath & "\Scripts"
        If Me.xOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim vFileInfo As New System.IO.FileInfo(Me.xOpenFileDialog.FileName)
            Dim vContent As String
            Using vStreamReader As System.IO.StreamReader = vFileInfo.OpenText()
                ' This constructor takes the plain text, and Encrypt() returns the ciphertext that
                ' item_Click later passes to Decrypt.
                Dim vM = New MESymmetric(MESymmetric.MEEncryptionType.Des, vStreamReader.ReadToEnd())
                vM.KeyBase64 = "SCRIPT_KEY_PLACEHOLDER"
                vM.IVBase64 = "SCRIPT_IV_PLACEHOLDER"
                vContent = vM.Encrypt()
            End Using
            ' The reader is closed before CreateText truncates the same file, which is then
            ' overwritten with the encrypted content.
            Using vStreamWriter = vFileInfo.CreateText
                vStreamWriter.Write(vContent)
            End Using
            MsgBox(vFileInfo.Name & "加密完成!", MsgBoxStyle.OkOnly, My.Application.Info.Title)
        End If
    End Sub

    Private Sub xClose_Click(sender As System.Object, e As System.EventArgs) Handles xClose.Click
        Me.Close()
    End Sub

    Private Sub xBackgroundWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles xBackgroundWorker.DoWork
        Dim vTwoParameter = CType(e.Argument, TwoParameter(Of String, Boolean))
        Dim vOnlyParse As Boolean = vTwoParameter.mValue2
        ' This runs on the worker thread, so the message boxes below are raised from there as
        ' well.
        Dim vResult As HandleResult(Of String) = executeSqlString(vTwoParameter.mValue1, vOnlyParse)
        If vOnlyParse Then
            If vResult.mResult = EMHandleResult.Success Then
                MsgBox("脚本正确,可以执行!", MsgBoxStyle.OkOnly, My.Application.Info.Title)
            Else
                MsgBox("脚本有错误：" & vResult.mValue, MsgBoxStyle.OkOnly, My.Application.Info.Title)
            End If
        Else
            If vResult.mResult = EMHandleResult.Success Then
                MsgBox("执行成功,影响语句为" & vResult.mValue & "条!", MsgBoxStyle.OkOnly, My.Application.Info.Title)
            Else
                MsgBox("脚本执行错误：" & vResult.mValue, MsgBoxStyle.OkOnly, My.Application.Info.Title)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs after DoWork ends, whatever the outcome, and restores the controls disabled by the
    ''' Execute and Parse clicks.
    ''' </summary>
    Private Sub xBackgroundWorker_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles xBackgroundWorker.RunWorkerCompleted
        Me.xExecute.Enabled = True
        Me.xParse.Enabled = True
        Me.xProgress.Visible = False
        Me.xProgress.IsRunning = False
        Me.xSliderTimeout.Enabled = True
        Me.xRibbonBar.Refresh()
    End Sub

    Private Sub xSliderTimeout_ValueChanged(sender As Object, e As EventArgs) Handles xSliderTimeout.ValueChanged
        ' The slider value is used as seconds and takes effect on the next execute or parse.
        _CommandTimeout = Me.xSliderTimeout.Value
        Me.xSliderTimeout.Text = String.Format("执行超时时间（{0}秒）", _CommandTimeout)
    End Sub
End Class
