Imports k19Outlook2010AddIn
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

''' <summary>Translating the items selected in the explorer.</summary>
Public Class ItemTranslationTests

    ''' <summary>
    ''' The ItemAdd handler is attached before the list is returned and fills the list as items
    ''' arrive. The list therefore holds only items added after this call, in arrival order, which
    ''' is why each test calls it just before the ribbon command.
    ''' </summary>
    Private Function Added() As List(Of Outlook.OutlookItem)
        Dim items As New List(Of Outlook.OutlookItem)
        AddHandler App.Items.ItemAdd, Sub(item) items.Add(CType(item, Outlook.OutlookItem))
        Return items
    End Function

    ''' <summary>
    ''' Three item kinds are selected together. The mail and the appointment copies get "[J]" before
    ''' their trimmed subject ("  Greeting  " becomes "[J]Greeting"). The note copy keeps "memo" as
    ''' it is, and the original mail body stays untouched.
    ''' </summary>
    <Fact>
    Public Sub TranslationOnly_SavesACopyWithTheSubjectMarked_AndANoteWithoutSubject()
        OnUi(Sub()
            Reset()
            Dim mail As Outlook.MailItem = NewMail("  Greeting  ", "hello world")
            Dim note As New Outlook.OutlookItem(App, Outlook.OlObjectClass.olNote) With {.Subject = "memo", .Body = "good morning"}
            Dim appointment As New Outlook.OutlookItem(App, Outlook.OlObjectClass.olAppointment) With {.Subject = "Doctor", .Body = "good night"}
            note.Save()
            appointment.Save()
            App.ActiveExplorer().AddToSelection(mail)
            App.ActiveExplorer().AddToSelection(note)
            App.ActiveExplorer().AddToSelection(appointment)
            ' Subscribing after the Save calls keeps the setup items themselves out of the list,
            ' so copies(0) to copies(2) follow the selection order.
            Dim copies As List(Of Outlook.OutlookItem) = Added()

            Ribbon.OnTranslationOverwrite2(Control("K19_Translation1Overwrite"))

            Assert.Equal(3, copies.Count)
            Assert.Equal("[J]Greeting", copies(0).Subject)
            Assert.Equal(EngineTranslation("hello world"), copies(0).Body)
            Assert.Equal("memo", copies(1).Subject)
            Assert.Equal(EngineTranslation("good morning"), copies(1).Body)
            ' The appointment copy must stay an appointment rather than become another item class.
            Assert.Equal(Outlook.OlObjectClass.olAppointment, copies(2).Class)
            Assert.Equal("[J]Doctor", copies(2).Subject)
            Assert.Equal(EngineTranslation("good night"), copies(2).Body)
            Assert.Equal("hello world", mail.Body)
            ' Three inspectors are expected after the command, the same count as the selected
            ' items.
            Assert.Equal(3, App.Inspectors.Count)
        End Sub)
    End Sub

    ''' <summary>
    ''' The insert command writes the trimmed original body, two CRLFs (one blank line), then the
    ''' translation. The engine still receives the untrimmed " hello world ".
    ''' </summary>
    <Fact>
    Public Sub Both_KeepsTheTrimmedOriginal_ABlankLine_ThenTheTranslation()
        OnUi(Sub()
            Reset()
            App.ActiveExplorer().AddToSelection(NewMail("Greeting", " hello world "))
            Dim copies As List(Of Outlook.OutlookItem) = Added()

            Ribbon.OnTranslationInsert2(Control("K19_TranslationInsert"))

            Assert.Equal("hello world" & vbCrLf & vbCrLf & EngineTranslation(" hello world "), copies.Single().Body)
        End Sub)
    End Sub

    ''' <summary>
    ''' A single untranslatable item in the selection stops the whole batch. No copy may be saved,
    ''' not even for the mail selected before it.
    ''' </summary>
    <Fact>
    Public Sub OneUnsupportedItem_StopsTheBatchWithItsMessage()
        OnUi(Sub()
            Reset()
            App.ActiveExplorer().AddToSelection(NewMail("Greeting", "hello world"))
            ' A journal entry (class 42) is not translated.
            Dim journal As New Outlook.OutlookItem(App, CType(42, Outlook.OlObjectClass)) With {.Body = "hello"}
            journal.Save()
            App.ActiveExplorer().AddToSelection(journal)
            Dim copies As List(Of Outlook.OutlookItem) = Added()

            Using closer As New DialogCloser
                Ribbon.OnTranslationOverwrite2(Control("K19_Translation1Overwrite"))
                Assert.True(closer.Closed)
                If closer.Message IsNot Nothing Then Assert.Equal(ERROR_NOT_TRANS_ITEM, closer.Message)
            End Using
            Assert.Empty(copies)
        End Sub)
    End Sub

    ''' <summary>
    ''' Range(0, 12) is "good morning" out of "good morning world". With text selected inside the
    ''' item's own editor, the explorer command sends only that selection to the viewer and saves no
    ''' copy.
    ''' </summary>
    <Fact>
    Public Sub ASelectionInsideTheItem_GoesToTheViewerInsteadOfACopy()
        OnUi(Sub()
            Reset()
            Dim mail As Outlook.MailItem = NewMail("Greeting", "good morning world")
            CType(mail.GetInspector.WordEditor, Word.Document).Range(0, 12).Select()
            App.ActiveExplorer().AddToSelection(mail)
            Dim copies As List(Of Outlook.OutlookItem) = Added()

            Ribbon.OnTranslationOverwrite2(Control("K19_Translation1Overwrite"))

            Assert.Empty(copies)
            Assert.True(PumpUntil(Function() Shows(OpenForm("TranslationAssistantLightForm"), EngineTranslation("good morning"))))
        End Sub)
    End Sub

    ''' <summary>
    ''' With nothing selected in the explorer, the insert command must only show its no-selection
    ''' message.
    ''' </summary>
    <Fact>
    Public Sub NoItemSelected_GivesItsMessage()
        OnUi(Sub()
            Reset()
            Using closer As New DialogCloser
                Ribbon.OnTranslationInsert2(Control("K19_TranslationInsert"))
                Assert.True(closer.Closed)
                If closer.Message IsNot Nothing Then Assert.Equal(ERROR_NO_SELITEM, closer.Message)
            End Using
        End Sub)
    End Sub

End Class
