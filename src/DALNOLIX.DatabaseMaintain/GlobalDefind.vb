''' <summary>
''' Turns database state, user mode and recovery model values into Chinese display text through
''' fixed Select Case tables. It also reads the Description attributes on enum fields through
''' reflection, either for one value or as a list of description and value pairs for a whole enum
''' type.
''' </summary>
Module GlobalDefind
    Public Function getDatabaseStateText(ByVal pState As EmDatabaseState) As String
        Select Case pState
            Case EmDatabaseState.ONLINE
                Return "在线状态"
            Case EmDatabaseState.OFFLINE
                Return "脱机状态"
            Case EmDatabaseState.EMERGENCY
                Return "紧急状态"
            Case EmDatabaseState.RECOVERING
                Return "恢复中"
            Case EmDatabaseState.RECOVERY_PENDING
                Return "恢复中断"
            Case EmDatabaseState.RESTORING
                Return "还原中"
            Case EmDatabaseState.SUSPECT
                Return "置疑"
            ' Any state not listed shows the same text as SUSPECT.
            Case Else
                Return "置疑"
        End Select
    End Function

    Public Function getDatabaseUserModeText(ByVal pState As EmDatabaseUserMode) As String
        Select Case pState
            Case EmDatabaseUserMode.MULTI_USER
                Return "多用户"
            Case EmDatabaseUserMode.SINGLE_USER
                Return "单用户"
            Case EmDatabaseUserMode.RESTRICTED_USER
                Return "限制用户"
            ' Unlisted user modes are shown as multi-user.
            Case Else
                Return "多用户"
        End Select
    End Function

    Public Function getDatabaseRecoveryModelText(ByVal pState As EmDatabaseRecoveryModel) As String
        Select Case pState
            Case EmDatabaseRecoveryModel.FULL
                Return "完整"
            Case EmDatabaseRecoveryModel.BULK_LOGGED
                Return "大容量日志"
            Case EmDatabaseRecoveryModel.SIMPLE
                Return "简单"
            Case Else
                Return "未知"
        End Select
    End Function

    Public Function getValueDescription(ByVal pEnumValue As [Enum]) As String
        Dim pFieldInfo As System.Reflection.FieldInfo = pEnumValue.GetType().GetField(pEnumValue.ToString())
        ' Looks up the field whose name matches the value's name and returns its Description,
        ' falling back to the plain enum name when no Description is set.
        Dim pDescribeAttribute As System.ComponentModel.DescriptionAttribute = System.Attribute.GetCustomAttribute(pFieldInfo, GetType(System.ComponentModel.DescriptionAttribute), True)
        If pDescribeAttribute IsNot Nothing Then
            Return pDescribeAttribute.Description
        Else
            Return pEnumValue.ToString
        End If
    End Function

    Public Function getValueDescriptionList(ByVal pEnumType As Type) As List(Of ValueObject(Of [Enum]))
        If Not pEnumType.IsEnum Then
            ' Non-enum types are rejected before any reflection is done.
            Throw New TypeLoadException("getValueDescriptionList只支持枚举类型，当前传递的类型" & pEnumType.FullName & "不是枚举类型")
        End If
        Dim xResult As New List(Of ValueObject(Of [Enum]))

        ' GetFields also returns the enum's hidden value__ instance field; it has no Description,
        ' so the check below keeps only the described members.
        For Each pFieldInfo As System.Reflection.FieldInfo In pEnumType.GetFields
            Dim pDescribeAttribute As System.ComponentModel.DescriptionAttribute = System.Attribute.GetCustomAttribute(pFieldInfo, GetType(System.ComponentModel.DescriptionAttribute), True)
            If pDescribeAttribute IsNot Nothing Then
                ' For these static enum fields GetValue ignores its argument and returns the
                ' member's value, which is boxed as [Enum].
                xResult.Add(New ValueObject(Of [Enum])(pDescribeAttribute.Description, pFieldInfo.GetValue(pEnumType)))
            End If
        Next

        Return xResult
    End Function
End Module
