' Shows a database's tables and views and lets the user browse the rows of one. On load it fetches
' the list of tables and views, sorted by TABLE_NAME, and splits them into a tables list and a
' views list. Clicking a name in either list loads that object into the grid, showing the total
' count and the rows returned. The clicked name is kept in the refresh button's Tag so the same
' query can be run again.
Imports Mana.DBProxy
Imports DevComponents.DotNetBar

Public Class FmTableView
    Private Property mTableList As List(Of TableViewInfo)

    Public Property mConnectionString As String

    Private Sub FmTableView_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            loadData()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.Title)
        End Try
    End Sub

    Private Sub loadData()
        xItemTable.Items.Clear()
        xItemView.Items.Clear()
        Using dal As New TableDA(mConnectionString)
            dal.mDBAgent.addOrder("TABLE_NAME", True)
            mTableList = dal.mFunctions.getAllList("")
            ' A null or empty result leaves both lists cleared.
            If mTableList Is Nothing Then
                Exit Sub
            ElseIf mTableList.Count = 0 Then
                Exit Sub
            End If
            For Each aInfo As TableViewInfo In mTableList
                ' Any type other than "BASE TABLE" goes to the views list.
                If aInfo.TABLE_TYPE = "BASE TABLE" Then
                    xItemTable.AddItem(aInfo.TABLE_NAME)
                Else
                    xItemView.AddItem(aInfo.TABLE_NAME)
                End If
            Next
        End Using
    End Sub

    Private Sub xItemTable_ItemClick(sender As Object, e As EventArgs) Handles xItemTable.ItemClick
        Dim aItem As BaseItem = CType(sender, BaseItem)
        If Not String.IsNullOrEmpty(aItem.Text) Then
            showTable(aItem.Text)
            ' The name is stored after showTable, so refresh repeats the last clicked name even if
            ' its query error was only shown in a message box.
            xRefresh.Tag = aItem.Text
        End If
    End Sub

    Private Sub showTable(pName As String)
        Using aSQL As New SqlAgent(mConnectionString)
            ' pageSize is taken from xSize before either query runs.
            aSQL.pageSize = xSize.Value
            Try
                xAll.Text = aSQL.getCount(pName)
                Dim aTable As DataTable = aSQL.select(pName)
                xDataGridView.DataSource = aTable
                xNow.Text = aTable.Rows.Count
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End Try
            xDataGridView.Refresh()
        End Using
    End Sub

    Private Sub xSize_ValueChanged(sender As Object, e As EventArgs) Handles xSize.ValueChanged
        xSize.Text = "一次读取记录数" & xSize.Value
    End Sub

    Private Sub xItemView_ItemClick(sender As Object, e As EventArgs) Handles xItemView.ItemClick
        Dim aItem As BaseItem = CType(sender, BaseItem)
        If Not String.IsNullOrEmpty(aItem.Text) Then
            showTable(aItem.Text)
            xRefresh.Tag = aItem.Text
        End If
    End Sub

    Private Sub xDataGridView_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles xDataGridView.DataError
        ' A column the grid cannot display is hidden, and handling the event stops the grid's
        ' default error dialog.
        xDataGridView.Columns(e.ColumnIndex).Visible = False
    End Sub

    Private Sub xRefresh_Click(sender As Object, e As EventArgs) Handles xRefresh.Click
        ' Tag stays Nothing until a list item is clicked, so refresh does nothing before then.
        If xRefresh.Tag IsNot Nothing Then
            showTable(xRefresh.Tag.ToString)
        End If
    End Sub
End Class
