' Builds the general-options panel, binding the control to itself and loading the language, the
' start choice and three on/off flags from AppSettings in the constructor. Property setters raise
' PropertyChanged for the bindings. Save writes the combo boxes' selected Tag values and the flags
' back to AppSettings, and saveOption calls Save when the panel is validated through
' IVisibilityTarget.
Imports System.ComponentModel
Imports System.Windows.Controls

Public Class OptionsUI : Inherits UserControl
Implements IVisibilityTarget, INotifyPropertyChanged
    Sub New()
        Me.DataContext = Me
        InitializeComponent()

        Dim indexLangue As Integer
        ' Maps the stored language to a combo index by comparing it with resource-loaded strings;
        ' a value matching no case leaves indexLangue at its default 0, so the first item is
        ' selected.
        Select Case AppSettings.GetOrAddSetting(AppSettings.LanguageKey, Nothing)
            Case EncryptedResources.LoadString(-2087659718)
                indexLangue = 0
            Case EncryptedResources.LoadString(-2087659579)
                indexLangue = 1
            Case EncryptedResources.LoadString(-2087659707)
                indexLangue = 2
        End Select
        cbxLangue.SelectedIndex = indexLangue

        Dim indexStart As Integer
        ' The start choice has five entries; the last three cases reuse the resource keys of the
        ' three language cases, so a stored start value equal to one of those language strings
        ' selects index 2 to 4.
        Select Case AppSettings.GetOrAddSetting(AppSettings.StartKey, Nothing)
            Case EncryptedResources.LoadString(-2087665567)
                indexStart = 0
            Case EncryptedResources.LoadString(-2087660794)
                indexStart = 1
            Case EncryptedResources.LoadString(-2087659718)
                indexStart = 2
            Case EncryptedResources.LoadString(-2087659579)
                indexStart = 3
            Case EncryptedResources.LoadString(-2087659707)
                indexStart = 4
        End Select
        cbxStart.SelectedIndex = indexStart

        ' CBool maps a Nothing value to False.
        DisplayNotifications = CBool(AppSettings.GetOrAddSetting(AppSettings.DisplayNotificationsKey, Nothing))
        ShowStatusbar = CBool(AppSettings.GetOrAddSetting(AppSettings.ShowStatusbarKey, Nothing))
        CheckVersion = CBool(AppSettings.GetOrAddSetting(AppSettings.CheckVersionKey, Nothing))
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Établissement du statut activé/désactivé de façon globale ou individuelle"
    Private _isLoaded As Boolean
    Public Function IsLoaded() As Boolean
        Return _isLoaded
    End Function
    ''' <summary>
    ''' Records the flag IsLoaded returns; the Loaded handler sets it to True.
    ''' </summary>
    Public Sub SetLoaded(ByVal value As Boolean) Implements IVisibilityTarget.refreshOption
        _isLoaded = value
    End Sub
    Private Sub OptionsTable_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetLoaded(True)
    End Sub
#End Region
#Region "Espace central"
    Private _displaynotifications As Boolean
    Public Property DisplayNotifications As Boolean
        Get
            Return _displaynotifications
        End Get
        Set(ByVal value As Boolean)
            _displaynotifications = value
            NotifyPropertyChanged("DisplayNotifications")
        End Set
    End Property
    Private _checkversion As Boolean
    Public Property CheckVersion As Boolean
        Get
            Return _checkversion
        End Get
        Set(ByVal value As Boolean)
            _checkversion = value
            NotifyPropertyChanged("CheckVersion")
        End Set
    End Property
    Private _showstatusbar As Boolean
    Public Property ShowStatusbar As Boolean
        Get
            Return _showstatusbar
        End Get
        Set(ByVal value As Boolean)
            _showstatusbar = value
            NotifyPropertyChanged("ShowStatusbar")
        End Set
    End Property
#End Region

    Public Sub Save()
        ' Stores the Tag of each selected item, not its displayed text; SelectedItem must not be
        ' Nothing here, and the constructor always assigns a SelectedIndex.
        AppSettings.SetSetting(AppSettings.LanguageKey, cbxLangue.SelectedItem.Tag)
        AppSettings.SetSetting(AppSettings.StartKey, cbxStart.SelectedItem.Tag)
        AppSettings.SetSetting(AppSettings.DisplayNotificationsKey, DisplayNotifications)
        AppSettings.SetSetting(AppSettings.ShowStatusbarKey, ShowStatusbar)
        AppSettings.SetSetting(AppSettings.CheckVersionKey, CheckVersion)
    End Sub

    ''' <summary>
    ''' Stores the panel's choices when the Options window is validated.
    ''' </summary>
    Public Function saveOption() As Boolean Implements IVisibilityTarget.saveOption
        Save()
        Return True
    End Function

    ''' <summary>
    ''' Has no body; the values are loaded only in the constructor.
    ''' </summary>
    Public Sub Refresh() Implements IVisibilityTarget.Refresh
    End Sub

    Private Sub NotifyPropertyChanged(ByVal nom As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(nom))
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Hands the update check to a script function named lance_checkupdate through
        ' UiHelpers.EvaluateScript.
        UiHelpers.EvaluateScript("lance_checkupdate")
    End Sub
End Class
