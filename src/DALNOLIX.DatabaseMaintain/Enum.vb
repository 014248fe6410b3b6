' Enumerations for a database's recovery model, read/write access, state and user access mode,
' where the recovery model members carry Chinese display text through Description attributes.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports Mana.Encrypt

Public Enum EmDatabaseRecoveryModel
    <Description("完整")> FULL = 1
    <Description("大容量日志")> BULK_LOGGED = 2
    <Description("简单")> SIMPLE = 3
End Enum

''仅为输入时,-- 模型保持完整才可更改可读性
Public Enum EmDatabaseReadWrite
    READ_ONLY
    READ_WRITE
End Enum

Public Enum EmDatabaseState
    ONLINE
    '正在备份主设备或文件。
    RESTORING
    '正在处理崩溃恢复。
    RECOVERING
    '此数据库要求恢复，而在处理恢复之前无法访问。
    RECOVERY_PENDING
    '检测到崩溃恢复故障。日志或共享文件可能已损坏。
    SUSPECT
    'SQL 以紧急修复模式装载数据库。DAC 可以访问此数据库。
    EMERGENCY
    '已手动使数据库脱机。此数据库不可访问。
    OFFLINE

End Enum

''仅为输入时, - -需要另外的时间，并要求数据完整性
Public Enum EmDatabaseUserMode
    SINGLE_USER = 1
    ''' <summary>
    ''' Zero, so MULTI_USER is the value an unassigned EmDatabaseUserMode holds.
    ''' </summary>
    MULTI_USER = 0
    RESTRICTED_USER = 2
End Enum
