Imports System.IO
Imports System.Xml.Linq
Imports k19Outlook2010AddIn

''' <summary>
''' Loads the add-in in an application domain of its own, so that each case starts with its own engine
''' data, in a program folder with the suite's programs or without them.
''' </summary>
Public Class IsolatedAddIn
    Inherits MarshalByRefObject

    ''' <summary>
    ''' This runs inside the child domain and returns the ribbon XML for ribbonId after starting the
    ''' add-in. Environment variables are process-wide, so the old LVX_ENGINE_DATA value is restored
    ''' in Finally even if Start throws.
    ''' </summary>
    Public Function CustomUI(ByVal engineData As String, ByVal ribbonId As String) As String
        Dim old As String = Environment.GetEnvironmentVariable("LVX_ENGINE_DATA")
        Try
            ' When engineData is Nothing the variable is left as it is. Otherwise it points to
            ' that file in the domain's own base folder.
            If engineData IsNot Nothing Then Environment.SetEnvironmentVariable("LVX_ENGINE_DATA", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, engineData))
            Start()
            Return Ribbon.GetCustomUI(ribbonId)
        Finally
            Environment.SetEnvironmentVariable("LVX_ENGINE_DATA", old)
        End Try
    End Function
End Class

''' <summary>Ribbon XML, engine choices, touch toggles.</summary>
Public Class RibbonTests

    Private Const Inspector As String = "Microsoft.Outlook.Mail.Read"
    Private Const Explorer As String = "Microsoft.Outlook.Explorer"

    ''' <summary>
    ''' Each call builds a fresh domain, so engine data read at start-up cannot carry over between
    ''' cases. When installSuite is False, the domain's base is a temporary copy of the test folder
    ''' without SuitePrograms.dll.
    ''' </summary>
    Private Shared Function Isolated(ByVal engineData As String, ByVal installSuite As Boolean, ByVal ribbonId As String) As XDocument
        Dim setup As AppDomainSetup = AppDomain.CurrentDomain.SetupInformation
        Dim folder As String = Nothing
        If Not installSuite Then
            ' The program's folder without the suite's programs.
            folder = Path.Combine(Path.GetTempPath(), "addin-nosuite-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                If Path.GetFileName(file) <> "SuitePrograms.dll" Then IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
            Next
            setup = New AppDomainSetup With {.ApplicationBase = folder}
        End If
        ' When the suite is installed, the new domain reuses the current setup and so the current
        ' base folder.
        Dim domain As AppDomain = AppDomain.CreateDomain("addin", Nothing, setup)
        Try
            ' IsolatedAddIn derives from MarshalByRefObject, so the unwrapped object is a proxy.
            ' CustomUI runs in the child domain, and only its string result crosses back.
            Dim addin As IsolatedAddIn = CType(domain.CreateInstanceFromAndUnwrap(Path.Combine(domain.BaseDirectory, "AddIn.Tests.dll"), GetType(IsolatedAddIn).FullName), IsolatedAddIn)
            Return XDocument.Parse(addin.CustomUI(engineData, ribbonId))
        Finally
            ' The domain is unloaded before the delete so the copied assemblies are released, then
            ' the temporary folder is removed recursively.
            AppDomain.Unload(domain)
            If folder IsNot Nothing Then Directory.Delete(folder, True)
        End Try
    End Function

    ''' <summary>
    ''' The result collects the id of every element at any depth. Elements without the attribute
    ''' convert to Nothing and are filtered out.
    ''' </summary>
    Private Shared Function Ids(ByVal xml As XDocument) As List(Of String)
        Return xml.Descendants().Select(Function(e) CStr(e.Attribute("id"))).Where(Function(id) id IsNot Nothing).ToList()
    End Function

    ''' <summary>
    ''' This collects callback names from onAction attributes in the same way, so a test can tell
    ''' inspector callbacks from explorer ones ending in "2".
    ''' </summary>
    Private Shared Function Actions(ByVal xml As XDocument) As List(Of String)
        Return xml.Descendants().Select(Function(e) CStr(e.Attribute("onAction"))).Where(Function(a) a IsNot Nothing).ToList()
    End Function

    ''' <summary>
    ''' Default engine data with the suite present gives the single pair drop-down, both suite
    ''' groups and the inspector callbacks without the "2" suffix.
    ''' </summary>
    <Fact>
    Public Sub Inspector_TwoPairs_SuiteInstalled_BaseWithPairDropDownAndBothGroups()
        Dim xml As XDocument = Isolated(Nothing, True, Inspector)

        Dim list As List(Of String) = Ids(xml)
        Assert.Contains("K19_SelectEngine", list)
        Assert.DoesNotContain("K19_SelectSource", list)
        Assert.Contains("K19_SearchTransGroup", list)
        Assert.Contains("K19_LVSpeechGroup", list)
        Assert.Contains("OnTranslationOverwrite", Actions(xml))
        Assert.Contains("OnSearchTranslation", Actions(xml))
        Assert.DoesNotContain("OnTranslationOverwrite2", Actions(xml))
    End Sub

    <Fact>
    Public Sub Explorer_ThreePairs_SuiteMissing_SourceTargetDropDowns_GroupsDropped()
        ' The multi-pair data gives separate source and target drop-downs. With SuitePrograms.dll
        ' absent, both suite groups are dropped, and no "###" text may remain anywhere in the XML.
        Dim xml As XDocument = Isolated("engine-data-multi.txt", False, Explorer)

        Dim list As List(Of String) = Ids(xml)
        Assert.Contains("K19_SelectSource", list)
        Assert.Contains("K19_SelectTarget", list)
        Assert.DoesNotContain("K19_SelectEngine", list)
        Assert.DoesNotContain("K19_SearchTransGroup", list)
        Assert.DoesNotContain("K19_LVSpeechGroup", list)
        Assert.Contains("OnTranslationOverwrite2", Actions(xml))
        Assert.DoesNotContain("###", xml.ToString())
    End Sub

    ''' <summary>
    ''' The explorer ribbon with the suite present must carry the "2" variants of the search and
    ''' speech callbacks.
    ''' </summary>
    <Fact>
    Public Sub Explorer_SuiteInstalled_TakesTheExplorerGroups()
        Dim actionList As List(Of String) = Actions(Isolated(Nothing, True, Explorer))

        Assert.Contains("OnSearchTranslation2", actionList)
        Assert.Contains("OnAddinSpeech2", actionList)
    End Sub

    ''' <summary>
    ''' Choosing pair 1 must invalidate only the style list, whose count then reports 2 styles for
    ''' that pair. Choosing style 1 makes "Technical" current and invalidates nothing.
    ''' </summary>
    <Fact>
    Public Sub PairAndStyle_ChangeTheLibrarysChoice_AndInvalidateOnlyTheStyleList()
        OnUi(Sub()
            Reset()
            Try
                Ribbon.OnSelectEngine(Control("K19_SelectEngine"), "", 1)
                Assert.Equal(1, Ribbon.GetSelectedEnginePair(Control("K19_SelectEngine")))
                Assert.Equal(New String() {"K19_SelectStyle"}, UI.Invalidated.ToArray())
                ' The invalidated style list asks again, for the new pair's styles.
                Assert.Equal(2, Ribbon.GetEngineStyleCount(Control("K19_SelectStyle")))

                ' Clearing the list first lets the style change be checked on its own.
                UI.Invalidated.Clear()
                Ribbon.OnSelectStyle(Control("K19_SelectStyle"), "", 1)
                Assert.Equal(1, Ribbon.GetSelectedEngineStyle(Control("K19_SelectStyle")))
                Assert.Equal("Technical", AddinLib.CurrentEngineStyle)
                Assert.Empty(UI.Invalidated)
            Finally
                ' Both indexes are put back to 0 so later tests start from the first pair and
                ' style.
                AddIn.SetEnginePairIndex(0)
                AddIn.SetEngineStyleIndex(0)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub SourceAndTarget_InvalidateTheButtons_OnlyWhenAvailabilityChanges()
        OnUi(Sub()
            Reset()
            Dim old As String = Environment.GetEnvironmentVariable("LVX_ENGINE_DATA")
            Dim buttons As String() = {"K19_Translation1Overwrite", "K19_TranslationInsert", "K19_SendToTA", "K19_DictionaryViewer", "K19_SearchTranslation", "K19_StyleManager"}
            Try
                ' The engine data is reloaded after the variable changes, so the multi-pair list
                ' takes effect in this domain.
                Environment.SetEnvironmentVariable("LVX_ENGINE_DATA", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "engine-data-multi.txt"))
                AddIn.InitializeEngines()

                ' Korean to Japanese is installed: only the style list follows.
                Ribbon.OnSelectSource(Control("K19_SelectSource"), "", 2)
                Assert.Equal("Korean to Japanese", AddinLib.CurrentEnginePair)
                Assert.Equal(New String() {"K19_SelectStyle"}, UI.Invalidated.ToArray())

                ' Korean to English is not: the buttons are invalidated and report disabled.
                UI.Invalidated.Clear()
                Ribbon.OnSelectTarget(Control("K19_SelectTarget"), "", 0)
                Assert.Equal("Korean to English", AddinLib.CurrentEnginePair)
                ' The style list is invalidated first, then the six command buttons in their fixed
                ' order. Any change to that order fails the exact array comparison.
                Assert.Equal(New String() {"K19_SelectStyle"}.Concat(buttons).ToArray(), UI.Invalidated.ToArray())
                Assert.False(Ribbon.GetButtonEnabled(Control("K19_SendToTA")))

                UI.Invalidated.Clear()
                ' Moving back to an installed pair changes availability again, so the buttons are
                ' invalidated again and report enabled.
                Ribbon.OnSelectTarget(Control("K19_SelectTarget"), "", 1)
                Assert.Equal(New String() {"K19_SelectStyle"}.Concat(buttons).ToArray(), UI.Invalidated.ToArray())
                Assert.True(Ribbon.GetButtonEnabled(Control("K19_SendToTA")))
            Finally
                ' The variable is restored first, then settings, engines and styles are reloaded,
                ' so later tests see the default engine data.
                Environment.SetEnvironmentVariable("LVX_ENGINE_DATA", old)
                AddIn.LoadSettings()
                AddIn.InitializeEngines()
                AddIn.InitializeStyles()
            End Try
        End Sub)
    End Sub

    ''' <summary>
    ''' Turning one touch mode on presses it and disables the other button, invalidating the
    ''' dictionary button and then the translation button. Turning the dictionary on switches the
    ''' modes over.
    ''' </summary>
    <Fact>
    Public Sub OnWatch_OneModeAtATime_EnabledAndPressedFollow()
        OnUi(Sub()
            Reset()
            Dim trans As RibbonControl = Control("K19_TouchTrans")
            Dim dict As RibbonControl = Control("K19_TouchDict")
            Try
                Ribbon.OnWatch(trans, True)
                Assert.True(Ribbon.TouchTrans_getPressed(trans))
                Assert.False(Ribbon.TouchDict_getPressed(dict))
                Assert.True(Ribbon.Watch_getEnabled(trans))
                Assert.False(Ribbon.Watch_getEnabled(dict))
                Assert.Equal(New String() {"K19_TouchDict", "K19_TouchTrans"}, UI.Invalidated.ToArray())

                Ribbon.OnWatch(dict, True)
                Assert.False(Ribbon.TouchTrans_getPressed(trans))
                Assert.True(Ribbon.TouchDict_getPressed(dict))
                Assert.False(Ribbon.Watch_getEnabled(trans))
                Assert.True(Ribbon.Watch_getEnabled(dict))
            Finally
                ' Turning the dictionary mode off inside Finally keeps a failed assertion from
                ' leaving it on for later tests. Afterwards, both buttons must be enabled again.
                Ribbon.OnWatch(dict, False)
            End Try
            Assert.False(Ribbon.TouchDict_getPressed(dict))
            Assert.True(Ribbon.Watch_getEnabled(trans))
            Assert.True(Ribbon.Watch_getEnabled(dict))
        End Sub)
    End Sub

    ''' <summary>
    ''' OnTouchTrans and OnTouchDict take only the control, turn their own mode on, and leave the
    ''' other button disabled, as OnWatch does.
    ''' </summary>
    <Fact>
    Public Sub OnTouchTrans_AndOnTouchDict_TurnTheirModeOn()
        OnUi(Sub()
            Reset()
            Dim trans As RibbonControl = Control("K19_TouchTrans")
            Dim dict As RibbonControl = Control("K19_TouchDict")
            Try
                Ribbon.OnTouchTrans(trans)
                Assert.True(Ribbon.Watch_getEnabled(trans))
                Assert.False(Ribbon.Watch_getEnabled(dict))

                Ribbon.OnTouchDict(dict)
                Assert.False(Ribbon.Watch_getEnabled(trans))
                Assert.True(Ribbon.Watch_getEnabled(dict))
            Finally
                Ribbon.OnWatch(dict, False)
            End Try
        End Sub)
    End Sub

End Class
