' Stores named settings in isolated storage and falls back to an in-memory dictionary when storage
' access throws. When App.HasQueryOverrides is set, reads come from UiHelpers.EvaluateScript
' instead, while writes go to the script and to storage. Keys are read-only strings loaded from
' EncryptedResources.
Imports System.IO.IsolatedStorage

Public NotInheritable Class AppSettings
    Public Shared ReadOnly PointsKey As String = EncryptedResources.LoadString(-2087662150)
    Public Shared ReadOnly AvecSKey As String = EncryptedResources.LoadString(-2087665315)
    Public Shared ReadOnly VidageKey As String = EncryptedResources.LoadString(-2087661552)
    Public Shared ReadOnly NoVidageFirstKey As String = EncryptedResources.LoadString(-2087665303)
    Public Shared ReadOnly MaxChronoKey As String = EncryptedResources.LoadString(-2087662519)
    Public Shared ReadOnly PlayerNameKey As String = EncryptedResources.LoadString(-2087662502)
    Public Shared ReadOnly LanguageKey As String = EncryptedResources.LoadString(-2087662483)
    Public Shared ReadOnly StartKey As String = EncryptedResources.LoadString(-2087662470)
    Public Shared ReadOnly CheckVersionKey As String = EncryptedResources.LoadString(-2087665657)
    Public Shared ReadOnly DisplayNotificationsKey As String = EncryptedResources.LoadString(-2087665558)
    Public Shared ReadOnly ShowStatusbarKey As String = EncryptedResources.LoadString(-2087665640)
    Public Shared ReadOnly NameKey01 As String = EncryptedResources.LoadString(-2087662582)
    Public Shared ReadOnly CoeffHauteurRowKey As String = EncryptedResources.LoadString(-2087662570)
    Public Shared ReadOnly NameKey03 As String = EncryptedResources.LoadString(-2087658013)
    Public Shared ReadOnly NameKey04 As String = EncryptedResources.LoadString(-2087662550)
    Public Shared ReadOnly NameKey05 As String = EncryptedResources.LoadString(-2087658523)
    Public Shared ReadOnly NameKey06 As String = EncryptedResources.LoadString(-2087662536)
    Public Shared ReadOnly BotCoteKey As String = EncryptedResources.LoadString(-2087665383)
    Public Shared ReadOnly BotSpeedKey As String = EncryptedResources.LoadString(-2087665369)
    Public Shared ReadOnly NameKey09 As String = EncryptedResources.LoadString(-2087662395)
    Public Shared ReadOnly DifficultyKey As String = EncryptedResources.LoadString(-2087662374)
    Public Shared ReadOnly AnimationStyleKey As String = EncryptedResources.LoadString(-2087662357)
    Public Shared ReadOnly AnimationModeKey As String = EncryptedResources.LoadString(-2087662340)
    Public Shared ReadOnly SettingKey14 As String = EncryptedResources.LoadString(-2087662449)
    Public Shared ReadOnly SmileysKey As String = EncryptedResources.LoadString(-2087662429)
    Public Shared ReadOnly RackGapKey As String = EncryptedResources.LoadString(-2087662413)

    ''' <summary>
    ''' Only used when isolated storage throws; it lives only as long as the process.
    ''' </summary>
    Private Shared _fallbackSettings As New Dictionary(Of String, Object)

    ''' <summary>
    ''' The default is stored only when the key is absent, so later defaults are ignored: calling
    ''' with 5 and then with 7 returns 5 both times.
    ''' </summary>
    Public Shared Function GetOrAddSetting(ByVal key As String, ByVal defaultValue As Object) As Object
        If EvdaLio.App.HasQueryOverrides Then
            ' With query overrides, storage is neither read nor written.
            Return UiHelpers.EvaluateScript(String.Format(EncryptedResources.LoadString(-2087662783), key))
        End If
        Dim settings As IsolatedStorageSettings
        Try
            settings = IsolatedStorageSettings.ApplicationSettings
            If Not settings.Contains(key) Then
                settings.Add(key, defaultValue)
                Return defaultValue
            End If
            Return settings(key)
        Catch ex As Exception
            ' The same get-or-add rule applies to the fallback.
            With _fallbackSettings
                If Not .ContainsKey(key) Then
                    .Add(key, defaultValue)
                    Return defaultValue
                End If
                Return .Item(key)
            End With
        End Try
    End Function

    Public Shared Sub SetSetting(ByVal key As String, ByVal value As Object)
        If EvdaLio.App.HasQueryOverrides Then
            ' No return follows, so the value is also written to storage below.
            UiHelpers.EvaluateScript(String.Format(EncryptedResources.LoadString(-2087662760), key, value))
        End If
        Try
            ' Indexer assignment adds the key or replaces its value.
            IsolatedStorageSettings.ApplicationSettings(key) = value
        Catch ex As Exception
            _fallbackSettings(key) = value
        End Try
    End Sub

    Public Shared Sub EnsureSetting(ByVal key As String, ByVal defaultValue As Object)
        ' The result is discarded, so this only stores the default when the key is missing; with
        ' query overrides it stores nothing.
        GetOrAddSetting(key, defaultValue)
    End Sub

    Public Shared Sub RemoveSetting(ByVal key As String)
        ' When storage is unavailable, the session's fallback entry is removed instead.
        Try
            ' Removing a missing key does nothing, and query overrides are not consulted here.
            IsolatedStorageSettings.ApplicationSettings.Remove(key)
        Catch ex As Exception
            _fallbackSettings.Remove(key)
        End Try
    End Sub
End Class
