' Wraps one executable's configuration file, opened once in the constructor and held in _Config,
' for reading and writing appSettings and SQL Server connection strings. Changes made through that
' object reach disk only when saveAppConfig runs, which addAppSetting and saveConnectionString
' call themselves but setAppString does not.
Imports System.Configuration

Public Class AppConfigProxy

    Dim _Config As System.Configuration.Configuration

    Public Sub New(ByVal pConfigFile As String)
        _Config = ConfigurationManager.OpenExeConfiguration(pConfigFile)
    End Sub


    ''' <summary>
    ''' Only a key that already exists is updated; a missing key is ignored, and the change stays in
    ''' memory until saveAppConfig is called.
    ''' </summary>
    Public Sub setAppString(ByVal pKey As String, ByVal pValue As String)
        If _Config.AppSettings.Settings(pKey) IsNot Nothing Then
            _Config.AppSettings.Settings(pKey).Value = pValue
        End If
    End Sub

    Public Sub addAppSetting(ByVal pKey As String, ByVal pValue As String)
        _Config.AppSettings.Settings.Add(pKey, pValue)
        Me.saveAppConfig()
    End Sub

    Public Sub saveAppConfig()
        _Config.Save(ConfigurationSaveMode.Modified)
    End Sub

    Public Function getAppString(ByVal pKey As String, ByVal pDefaultValue As String) As String
        If _Config.AppSettings.Settings(pKey) Is Nothing Then Return pDefaultValue
        Return _Config.AppSettings.Settings(pKey).Value
    End Function

    Public Sub saveConnectionString(ByVal key As String, ByVal connectionString As String)
        ' An existing entry under the same key is removed before the new one is added, so the call
        ' replaces the entry rather than colliding with it.
        Dim v As New ConnectionStringSettings(key, connectionString, "System.Data.SqlClient")
        With _Config.ConnectionStrings
            If .ConnectionStrings(key) IsNot Nothing Then
                .ConnectionStrings.Remove(key)
            End If
            .ConnectionStrings.Add(v)
            Me.saveAppConfig()
        End With
    End Sub

    Public Function readConnectionString(ByVal key As String, ByVal defaultValue As String) As String
        ' No connection strings, or none under this key, yields defaultValue; any exception also
        ' yields defaultValue after a message box that names the key.
        Try
            If _Config.ConnectionStrings.ConnectionStrings.Count = 0 Then
                Return defaultValue
            End If
            With _Config.ConnectionStrings
                If .ConnectionStrings(key) Is Nothing Then
                    Return defaultValue
                End If
                Return .ConnectionStrings(key).ConnectionString
            End With
        Catch ex As Exception
            MsgBox("无法读取属性值" & key)
            Return defaultValue
        End Try
    End Function
End Class
