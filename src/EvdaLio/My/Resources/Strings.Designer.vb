Namespace My.Resources

    '''<summary>
    '''  Une classe de ressource fortement typée destinée, entre autres, à la consultation des chaînes localisées.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class Strings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Public Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(EncryptedResources.LoadString(-2087659035), GetType(Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
        '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Public Shared ReadOnly Property btnCancel() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659014), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnClose() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087660727), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnHelp() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659126), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnHome() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087660357), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnNext() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087660371), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnOK() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659112), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnOptions() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659100), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnOptionsTable() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659081), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnPrevious() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087660389), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnQuit() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659443), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnStartGame() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659429), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property btnSubmit() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659412), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CmdMissingCommand() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659396), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CmdNoParam() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659500), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CmdUnknown() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659481), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefArticle() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659466), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefGoogle() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659319), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Definition() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659303), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefNoDefinition() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659288), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefServerError() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659266), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefWait() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659371), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameIllegalWord() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659357), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameNoContact() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087659332), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGamePlural() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663785), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameSplittedWord() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663763), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameStartPosition() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663863), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameTextLength() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663836), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameTimeOut() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663810), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorGameWordAlignment() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663657), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Game() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663630), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsBotRating() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663617), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsBotsEnabled() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663720), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsBotSpeed() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663689), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsBotSpeeds() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664047), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsClearBoard() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664022), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsNoClearFirstTurn() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664122), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsNoS() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664088), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsObjective() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664065), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameOptionsTurnTime() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663912), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameResultDlg() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663886), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GameResultDlgEq() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663994), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663972), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuClear() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663959), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuCopy() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087663943), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuCut() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664314), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuPaste() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664300), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MenuSave() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664284), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOCheckNow() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664267), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOCheckVersion() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664380), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOChooseMode() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664357), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOConnected() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664340), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OODisplayNotifications() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664322), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOEnglish() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664163), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOEnglishRoom() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664147), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOFrench() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664255), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOFrenchRoom() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664242), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOGerman() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664221), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOGermanRoom() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664208), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOHome() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664571), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOInterface() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664560), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOLanguage() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664542), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOMultiplayer() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664523), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOMultiplayerDesc() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664631), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOPlayerName() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664607), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOShowStatusbar() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664590), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOSingle() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664440), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOSinglePlayer() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664423), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOSinglePlayerDesc() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664404), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOSiteLinkText() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664505), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOSiteText() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664486), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOStart() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664467), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOStartEnglish() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664453), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOStartFrench() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664818), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OOStartGerman() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664798), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitConfirmation() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664778), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RobotDictLoaded() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664881), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RobotDictLoading() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664859), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RobotTimer() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664838), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RobotTimerExceeded() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664691), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SaveDlgFilter() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664668), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SmileysShow() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664648), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Turn() As String
            Get
                Return ResourceManager.GetString(EncryptedResources.LoadString(-2087664758), resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LanguageFrench() As String
            Get
                Return ResourceManager.GetString("LanguageFrench", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MentionDef() As String
            Get
                Return ResourceManager.GetString("MentionDef", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
