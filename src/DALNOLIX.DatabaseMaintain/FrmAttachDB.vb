''' <summary>
''' Collects a database file and a log file to attach, then reports the user's choice through
''' DialogResult. Picking the data file fills its box. If the log box is still empty, it looks for a
''' matching _log.ldf beside the data file, and otherwise asks the user to choose one. The log panel
''' hides while rebuilding the log is checked.
''' </summary>
Public Class FrmAttachDB

    Private Sub xAttach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xAttach.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub xData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xData.Click
        If fileDB.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim strDBFile As String = fileDB.FileName
            Me.txtDBFile.ControlText = strDBFile
            '确定日志文件
            If String.IsNullOrEmpty(txtLogFile.ControlText) Then
                Dim strLogFile As String = String.Empty
                ' The check ignores case, so DATA.MDF also matches; other extensions go straight
                ' to the warning.
                If strDBFile.EndsWith(".mdf", True, Nothing) Then
                    ' Swaps the last four characters for the log suffix, e.g. C:\Data\DalnoLix.mdf
                    ' becomes C:\Data\DalnoLix_log.ldf.
                    strLogFile = strDBFile.Substring(0, strDBFile.Length - 4) & "_log.ldf"
                    If System.IO.File.Exists(strLogFile) Then
                        txtLogFile.ControlText = strLogFile
                        ' Leaving here skips the warning once a matching log file exists.
                        Exit Sub
                    End If
                End If
                ' Reached when the name lacks .mdf or the derived log file is absent.
                MsgBox("日志文件无法自动匹配,请手工选择日志文件!", MsgBoxStyle.OkOnly, "")
            End If
        End If
    End Sub

    Private Sub xLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xLog.Click
        If fileLog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtLogFile.ControlText = fileLog.FileName
        End If
    End Sub

    Private Sub checkControl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (txtDBFile.Text.Length > 0 And txtLogFile.Text.Length > 0) Then
            xAttach.Enabled = True
        Else
            xAttach.Enabled = False
        End If
    End Sub

    Private Sub xRebuildLog_CheckedChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.CheckBoxChangeEventArgs) Handles xRebuildLog.CheckedChanged
        xLogPanel.Visible = Not xRebuildLog.Checked
        ' Redraws the item panel so its layout follows the visibility change.
        xItemPanel.Refresh()
    End Sub

    Private Sub FrmAttachDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Read-only boxes mean paths are set through the file dialogs.
        txtDBFile.TextBox.ReadOnly = True
        txtLogFile.TextBox.ReadOnly = True
    End Sub
End Class
