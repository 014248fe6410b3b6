''' <summary>
''' Checks the text and description helpers for the database enums, using listed members and
''' integers cast to the enum types so the fallback branches run, plus the error raised for a
''' non-enum type.
''' </summary>
Public Class GlobalDefindTests

    <Fact>
    Public Sub StateModeAndModelTextsFallBackForUnlistedValues()
        Assert.Equal("脱机状态", getDatabaseStateText(EmDatabaseState.OFFLINE))
        Assert.Equal("置疑", getDatabaseStateText(CType(99, EmDatabaseState)))
        Assert.Equal("单用户", getDatabaseUserModeText(EmDatabaseUserMode.SINGLE_USER))
        Assert.Equal("多用户", getDatabaseUserModeText(CType(9, EmDatabaseUserMode)))
        Assert.Equal("简单", getDatabaseRecoveryModelText(EmDatabaseRecoveryModel.SIMPLE))
        Assert.Equal("未知", getDatabaseRecoveryModelText(CType(0, EmDatabaseRecoveryModel)))
    End Sub

    <Fact>
    Public Sub DescriptionListHoldsDescribedMembersAndRefusesOtherTypes()
        Dim xList = getValueDescriptionList(GetType(EmDatabaseRecoveryModel))
        ' The order and indexes follow the returned list, so index 1 holds BULK_LOGGED.
        Assert.Equal({"完整", "大容量日志", "简单"}, xList.Select(Function(p) p.ToString).ToArray)
        Assert.Equal(EmDatabaseRecoveryModel.BULK_LOGGED, xList(1).mValue)
        Assert.Empty(getValueDescriptionList(GetType(EmDatabaseReadWrite)))
        Assert.Equal("大容量日志", getValueDescription(EmDatabaseRecoveryModel.BULK_LOGGED))
        ' Expects the plain member name READ_ONLY back, which matches the empty list above.
        Assert.Equal("READ_ONLY", getValueDescription(EmDatabaseReadWrite.READ_ONLY))
        Assert.Throws(Of TypeLoadException)(Function() getValueDescriptionList(GetType(String)))
    End Sub
End Class
