Imports System.Windows
Imports System.Windows.Browser
Imports System.Windows.Media

Partial Public NotInheritable Class App
	Inherits Application

	Public Shared Difficulty As Integer
	Public Shared HasQueryOverrides As Boolean
	Public Shared ShowHints As Boolean
	Public Shared ScaleFactor As Double

	Public Sub New()
		Me.InitializeComponent()
	End Sub

	' Code à exécuter lorsque l'application est lancée (par exemple, en double-cliquant sur un raccourci)
	' Ce code ne s'exécutera pas lorsque l'application est réactivée
	Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup

		Dim params As IDictionary(Of String, String) = HtmlPage.Document.QueryString
		HasQueryOverrides = params.ContainsKey("o")
		If HasQueryOverrides Then
			' g is a percentage: g=150 gives a ScaleFactor of 1.5, and no g gives 1. Both options are
			' read only when o is present.
			ShowHints = CBool(params("o"))
			ScaleFactor = If(params.ContainsKey("g"), CDbl(params("g")) / 100.0, 1.0)
		End If

		Difficulty = CInt(AppSettings.GetOrAddSetting(AppSettings.DifficultyKey, 1))

		'Pour la transformation de la barre de temps
		With Resources
			' Each brush is the value of its style's first setter, so that setter must stay first
			' and hold a SolidColorBrush.
			BrushPalette.HighlightBrush = CType(CType(CType(.Item("StyleBarreDeTemps"), Style).Setters.Item(0), Setter).Value, SolidColorBrush)
			BrushPalette.BorderBrush = CType(CType(CType(.Item(EncryptedResources.LoadString(-2087660742)), Style).Setters.Item(0), Setter).Value, SolidColorBrush)
		End With

		RootVisual = New Lobby()
	End Sub

	Private Sub Application_Exit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Exit

	End Sub

	Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As ApplicationUnhandledExceptionEventArgs) Handles Me.UnhandledException
		' Marked handled so the plugin keeps running; the report is queued to run after this
		' handler returns.
		If Not System.Diagnostics.Debugger.IsAttached Then
			'This prevents the browser opens an error window
			e.Handled = True
			Deployment.Current.Dispatcher.BeginInvoke(New Action(Of ApplicationUnhandledExceptionEventArgs)(AddressOf Me.ReportErrorToDOM), e)
		End If
	End Sub

	Private Sub ReportErrorToDOM(ByVal e As ApplicationUnhandledExceptionEventArgs)
		Try
			Dim errorMsg As String = e.ExceptionObject.Message + e.ExceptionObject.StackTrace
			' Double quotes become single ones so the text cannot close the script string literal
			' below.
			errorMsg = errorMsg.Replace(""""c, "'"c).Replace(vbCrLf, "<br/>")

			HtmlPage.Window.Eval("throw new Error(""Unhandled Error in Silverlight Application " + errorMsg + """);")
		Catch
		End Try
	End Sub
End Class
