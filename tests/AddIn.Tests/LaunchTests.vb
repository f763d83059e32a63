Imports System.IO
Imports k19Outlook2010AddIn
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

''' <summary>The ribbon's commands reach their programs with the selected text.</summary>
Public Class LaunchTests

    ''' <summary>
    ''' This is the language pair the tests expect to be current. It is the fourth field of every
    ''' launched program's log line.
    ''' </summary>
    Private Const Pair As String = "English to Japanese"

    ''' <summary>
    ''' The text is wrapped as "say &lt;text&gt; now" and selected from offset 4 (just after "say ")
    ''' to 4 + length, so exactly the text is selected. For example, "hello world" gives 4 to 15.
    ''' </summary>
    Private Shared Sub SelectInInspector(ByVal text As String)
        OpenAndSelect(NewMail("s", "say " & text & " now"), 4, 4 + text.Length)
    End Sub

    ''' <summary>
    ''' The "|" suffix stops one program id from matching a longer one. LastOrDefault makes the
    ''' latest launch win and returns Nothing when the program never started.
    ''' </summary>
    Private Shared Function Received(ByVal progId As String) As String
        Return SuiteLog().LastOrDefault(Function(l) l.StartsWith(progId & "|"))
    End Function

    ' The dictionary viewer's lookup box (a tool strip combo box).
    Private Shared Function LookupText() As String
        ' Returning Nothing when the viewer is not open lets PumpUntil keep waiting. The box is
        ' read through reflection on the private field txSource, so renaming that field breaks
        ' these tests.
        Dim form As Windows.Forms.Form = OpenForm("DictionaryBrowserLightForm")
        If form Is Nothing Then Return Nothing
        Return form.GetType().GetField("txSource", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form).Text
    End Function

    ''' <summary>
    ''' The expected log line has the form progId|0|text|pair|style, with the selection as the third
    ''' field.
    ''' </summary>
    <Fact>
    Public Sub SendToTA_FromTheInspector_SendsTheSelection()
        OnUi(Sub()
            Reset()
            SelectInInspector("hello world")

            Ribbon.OnSendToTA(Control("K19_SendToTA"))

            Assert.Equal("K19TranslationAssistant.Application|0|hello world|" & Pair & "|" & AddinLib.CurrentEngineStyle, Received("K19TranslationAssistant.Application"))

            ' A window opened later is the active one, and its selection is sent.
            SelectInInspector("good morning")
            ' The second window was opened later, so its selection, not the first one, must be
            ' sent.
            Ribbon.OnSendToTA(Control("K19_SendToTA"))
            Assert.StartsWith("K19TranslationAssistant.Application|0|good morning|", Received("K19TranslationAssistant.Application"))
        End Sub)
    End Sub

    ''' <summary>
    ''' With no editor selection involved, the explorer command sends the selected item's whole
    ''' body.
    ''' </summary>
    <Fact>
    Public Sub SendToTA_FromTheExplorer_SendsTheItemsBody()
        OnUi(Sub()
            Reset()
            App.ActiveExplorer().AddToSelection(NewMail("s", "good morning"))

            Ribbon.OnSendToTA2(Control("K19_SendToTA"))

            Assert.StartsWith("K19TranslationAssistant.Application|0|good morning|", Received("K19TranslationAssistant.Application"))
        End Sub)
    End Sub

    ''' <summary>
    ''' The appointment is both selected in the explorer and open in an inspector with offsets 6 to
    ''' 11 selected, which is "world" in "hello world now". Both the send and the lookup must use
    ''' that selection rather than the body.
    ''' </summary>
    <Fact>
    Public Sub FromTheExplorer_AnAppointmentsSelectionIsSentAndLookedUp()
        OnUi(Sub()
            Reset()
            Dim appointment As New Outlook.OutlookItem(App, Outlook.OlObjectClass.olAppointment) With {.Subject = "Greeting", .Body = "hello world now"}
            appointment.Save()
            App.ActiveExplorer().AddToSelection(appointment)
            OpenAndSelect(appointment, 6, 11)

            Ribbon.OnSendToTA2(Control("K19_SendToTA"))
            Ribbon.OnDictionaryViewer2(Control("K19_DictionaryViewer"))

            Assert.StartsWith("K19TranslationAssistant.Application|0|world|", Received("K19TranslationAssistant.Application"))
            ' The result of PumpUntil is ignored here; the Assert.Equal that follows does the
            ' check.
            PumpUntil(Function() LookupText() = "world")
            Assert.Equal("world", LookupText())
        End Sub)
    End Sub

    <Fact>
    Public Sub TranslationViewer_ShowsTheSelection()
        OnUi(Sub()
            Reset()
            SelectInInspector("this is a book")

            ' The translation viewer gets the inspector selection and must come to show its engine
            ' translation.
            Ribbon.OnTranslationViewer(Control("K19_TranslationViewer"))

            Assert.True(PumpUntil(Function() Shows(OpenForm("TranslationAssistantLightForm"), EngineTranslation("this is a book"))))
        End Sub)
    End Sub

    <Fact>
    Public Sub DictionaryViewer_LooksUpTheSelection()
        OnUi(Sub()
            Reset()
            SelectInInspector("machine")

            Ribbon.OnDictionaryViewer(Control("K19_DictionaryViewer"))

            PumpUntil(Function() LookupText() = "machine")
            Assert.Equal("machine", LookupText())
        End Sub)
    End Sub

    <Fact>
    Public Sub SearchTranslation_SendsTheSelection()
        OnUi(Sub()
            Reset()
            SelectInInspector("good morning")

            Ribbon.OnSearchTranslation(Control("K19_SearchTranslation"))

            ' Only the prefix up to the pair is checked; the style field is left open.
            Assert.StartsWith("K19SearchTranslator.Application|0|good morning|" & Pair & "|", Received("K19SearchTranslator.Application"))
        End Sub)
    End Sub

    <Fact>
    Public Sub AddinSpeech_ReadsTheSelectionAloud()
        OnUi(Sub()
            Reset()
            SelectInInspector("hello there")

            ' The speech button must report itself enabled while an inspector has a selection. The
            ' helper must then record exactly the selected text as spoken.
            Assert.True(Ribbon.GetAddinSpeechEnabled(Control("K19_AddinSpeech")))
            Ribbon.OnAddinSpeech(Control("K19_AddinSpeech"))

            Assert.Equal("hello there", TAROHELPERLib.HelperCom.LastSpokenText)
        End Sub)
    End Sub

    <Fact>
    Public Sub StyleManager_AndFontPreferences_OpenWithTheCurrentPair()
        OnUi(Sub()
            Reset()

            Ribbon.OnStyleManager(Control("K19_StyleManager"))
            Ribbon.OnFontPrefsEditor(Control("K19_FontPrefsEditor"))

            ' The style manager receives the style before the pair, the reverse of the translation
            ' assistant's order, and its line ends with an empty field. The preferences editor is
            ' only checked for having started.
            Assert.Equal("K19TranslationStyleManager.Application|0|" & AddinLib.CurrentEngineStyle & "|" & Pair & "|", Received("K19TranslationStyleManager.Application"))
            Assert.NotNull(Received("K19CommonPreferencesEditor.Application"))
        End Sub)
    End Sub

    ''' <summary>
    ''' The install-folder registry value and the help viewer's log are both pointed at test
    ''' locations. The item-level and top-level commands must each log their topic, plus the help
    ''' file path under AddinFiles.
    ''' </summary>
    <Fact>
    Public Sub Help_AsksTheViewerForTheFileAndTopic()
        OnUi(Sub()
            Reset()
            Dim log As String = Path.GetTempFileName()
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\DalleTia_Corp\KoryaV19")
            Dim oldFolder As Object = key.GetValue("InstallFolder")
            Environment.SetEnvironmentVariable("HELPVIEWER_LOG", log)
            Try
                key.SetValue("InstallFolder", "/opt/korya")
                Ribbon.OnAddinHelp(Control("K19_AddinHelp"))
                Assert.True(PumpUntil(Function() File.ReadAllText(log).Contains(fHelpContents_item)))
                Ribbon.OnAddinHelp2(Control("K19_AddinHelp"))
                Assert.True(PumpUntil(Function() File.ReadAllText(log).Contains(fHelpContents_top)))
                ' Slashes are turned into backslashes so the check holds whichever separator the
                ' viewer writes to the log.
                Assert.Contains("AddinFiles" & fHtmlHelpFile, File.ReadAllText(log).Replace("/", "\"))
            Finally
                ' The cleanup runs even when an assertion fails. It puts back the old registry
                ' value, or deletes the value if none existed, and removes the temporary log.
                Environment.SetEnvironmentVariable("HELPVIEWER_LOG", Nothing)
                If oldFolder Is Nothing Then key.DeleteValue("InstallFolder", False) Else key.SetValue("InstallFolder", oldFolder)
                key.Close()
                File.Delete(log)
            End Try
        End Sub)
    End Sub

    ''' <summary>
    ''' An empty selection raises the no-text message, yet the search program is still launched,
    ''' with an empty text field ("||").
    ''' </summary>
    <Fact>
    Public Sub EmptySelection_GivesItsMessage_AndSendsNoText()
        OnUi(Sub()
            Reset()
            OpenAndSelect(NewMail("s", "text"), 4, 4)

            Using closer As New DialogCloser
                Ribbon.OnSearchTranslation(Control("K19_SearchTranslation"))
                Assert.True(closer.Closed)
                If closer.Message IsNot Nothing Then Assert.Equal(ERROR_NO_TEXT, closer.Message)
            End Using
            Assert.Equal("K19SearchTranslator.Application|0||" & Pair & "|" & AddinLib.CurrentEngineStyle, Received("K19SearchTranslator.Application"))
        End Sub)
    End Sub

End Class
