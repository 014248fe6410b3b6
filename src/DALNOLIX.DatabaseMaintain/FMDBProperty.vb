''' <summary>
''' Dialog that shows a database's recovery model, read-only flag and auto-shrink flag, and writes
''' back only the settings the user changed. On load it fills the recovery-mode list, shows the
''' values from mDatabaseInfo, then disables OK; any checkbox or selection change enables it again.
''' OK applies the changes through DatabaseDA using mConnectionString. mDatabaseInfo must be set
''' before the form loads, and mConnectionString before OK is clicked.
''' </summary>
Public Class FMDBProperty

    Public Property mDatabaseInfo As DatabaseInfo

    Public mConnectionString As String

    Private Sub FMDBProperty_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        loadSelect()
        showValue()

        ' This runs after showValue because setting the controls there can raise the change
        ' handlers, which would otherwise leave OK enabled.
        checkControl(False)
    End Sub

    Private Sub loadSelect()
        xRecoveryMode.ComboBoxEx.DataSource = GlobalDefind.getValueDescriptionList(GetType(EmDatabaseRecoveryModel))

    End Sub

    Private Sub showValue()
        Dim xDataSource = CType(xRecoveryMode.ComboBoxEx.DataSource, List(Of ValueObject(Of [Enum])))
        ' Matches the list entry whose enum value, as an integer, equals the stored model; if none
        ' matches, Find returns Nothing and no item is selected.
        xRecoveryMode.SelectedItem = xDataSource.Find(Function(p) Convert.ToInt32(p.mValue) = mDatabaseInfo.mRecoveryModel)
        xReadonly.Checked = mDatabaseInfo.mReadonly
        xIsAutoShrink.Checked = mDatabaseInfo.mIsAutoShrink
    End Sub

    Private Sub saveValue()
        Using xDatabaseDA As New DatabaseDA(mConnectionString)
            ' Each setting is compared with its loaded value, so unchanged settings issue no
            ' database call.
            If xIsAutoShrink.Checked <> mDatabaseInfo.mIsAutoShrink Then
                xDatabaseDA.setDatabaseAutoShrink(mDatabaseInfo, xIsAutoShrink.Checked)
            End If
            Dim xObjectSelectItem = CType(xRecoveryMode.SelectedItem, ValueObject(Of [Enum]))
            If Convert.ToInt32(xObjectSelectItem.mValue) <> mDatabaseInfo.mRecoveryModel Then
                xDatabaseDA.setDatabaseRecoveryModel(mDatabaseInfo, Convert.ToInt32(xObjectSelectItem.mValue))
            End If
            If xReadonly.Checked <> mDatabaseInfo.mReadonly Then
                ' The checkbox state picks READ_ONLY when checked and READ_WRITE when cleared.
                xDatabaseDA.setDatabaseReadWrite(mDatabaseInfo, IIf(xReadonly.Checked, EmDatabaseReadWrite.READ_ONLY, EmDatabaseReadWrite.READ_WRITE))
            End If
        End Using
    End Sub

    Private Sub checkControl(ByVal pIsChange As Boolean)
        xOK.Enabled = False
        ' OK becomes enabled on any change event, even if the user later restores the original
        ' values.
        If pIsChange Then
            xOK.Enabled = True
        End If
    End Sub

    Private Sub xCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.CheckBoxChangeEventArgs) Handles xReadonly.CheckedChanged, xIsAutoShrink.CheckedChanged
        checkControl(True)
    End Sub

    Private Sub xRecoveryMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xRecoveryMode.SelectedIndexChanged
        checkControl(True)
    End Sub

    Private Sub xOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xOK.Click
        ' Saving runs before DialogResult is set, so if saveValue throws, the dialog is not closed
        ' with OK.
        saveValue()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub xCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
End Class
