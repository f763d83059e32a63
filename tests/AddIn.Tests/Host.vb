Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports k19Outlook2010AddIn
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The host's services as Outlook's VSTO loader gives them: the Application as host item, no data cache.</summary>
Public Class HostServices
    Implements IServiceProvider, IHostItemProvider

    Private ReadOnly fApp As Outlook.Application

    Public Sub New(ByVal app As Outlook.Application)
        fApp = app
    End Sub

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(IHostItemProvider) Then Return Me
        Return Nothing
    End Function

    Public Function GetHostObject(ByVal primaryType As Type, ByVal primaryCookie As String) As Object Implements IHostItemProvider.GetHostObject
        Return fApp
    End Function
End Class

''' <summary>The ribbon as Office holds it: records which controls the add-in invalidates.</summary>
Public Class RibbonUI
    Implements IRibbonUI

    Public ReadOnly Invalidated As New List(Of String)

    Public Sub InvalidateControl(ByVal ControlID As String) Implements IRibbonUI.InvalidateControl
        Invalidated.Add(ControlID)
    End Sub
End Class

Public Class RibbonControl
    Implements IRibbonControl

    Private ReadOnly fId As String

    Public Sub New(ByVal id As String)
        fId = id
    End Sub

    Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Get
            Return fId
        End Get
    End Property
End Class

''' <summary>
''' Loads the add-in once per application domain as Outlook does (the add-in keeps one ribbon and one
''' library for its life), on Outlook 2010's stand-in.
''' </summary>
Public Module Host

    Private fInvoker As Control

    ''' <summary>
    ''' Runs the action on the one thread that holds the add-in and its windows (as Outlook's UI thread
    ''' does), with a message loop of its own; its failure is the caller's.
    ''' </summary>
    Public Sub OnUi(ByVal action As Action)
        If fInvoker Is Nothing Then
            Dim ready As New Threading.ManualResetEvent(False)
            Dim thread As New Threading.Thread(Sub()
                                                   Dim invoker As New Control()
                                                   invoker.CreateControl()
                                                   fInvoker = invoker
                                                   ready.Set()
                                                   Application.Run()
                                               End Sub)
            thread.SetApartmentState(Threading.ApartmentState.STA)
            thread.IsBackground = True
            thread.Start()
            ready.WaitOne()
        End If
        Dim failure As Exception = Nothing
        fInvoker.Invoke(New MethodInvoker(Sub()
                                              Try
                                                  action()
                                              Catch ex As Exception
                                                  failure = ex
                                              End Try
                                          End Sub))
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Public Const EnginePairKey As String = "Software\DalleTia_Corp\KoryaV19\Addin2007\Outlook2010"

    Public App As Outlook.Application
    Public AddIn As ThisAddIn
    Public Ribbon As OutlookRibbon
    Public UI As RibbonUI

    Public Sub Start()
        If AddIn IsNot Nothing Then Return
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(EnginePairKey, False)
        App = New Outlook.Application("14.0.0.7015", "Arial", 10)
        AddIn = New ThisAddIn(New Microsoft.Office.Tools.Outlook.Factory(), New HostServices(App))
        Dim entry As IEntryPoint = AddIn
        entry.Initialize()
        entry.InitializeDataBindings()
        Ribbon = CType(AddIn.RequestService(GetType(IRibbonExtensibility).GUID), OutlookRibbon)
        UI = New RibbonUI
        Ribbon.Ribbon_Load(UI)
        entry.FinishInitialization()
    End Sub

    ''' <summary>Starts the add-in if needed and puts the windows, the log and the pair back as at the start.</summary>
    Public Sub Reset()
        Start()
        For Each inspector As Outlook.Inspector In App.Inspectors
            inspector.Close(Outlook.OlInspectorClose.olDiscard)
        Next
        App.ActiveExplorer().ClearSelection()
        UI.Invalidated.Clear()
        SuiteLog().Clear()
    End Sub

    ''' <summary>What the suite's programs received, "ProgID|command|text|pair|style".</summary>
    Public Function SuiteLog() As List(Of String)
        Return SuitePrograms.SuiteLog.Received
    End Function

    Public Function Control(ByVal id As String) As RibbonControl
        Return New RibbonControl(id)
    End Function

    ''' <summary>A saved mail item with the body (Word's form: "\r" paragraphs, "\v" line breaks).</summary>
    Public Function NewMail(ByVal subject As String, ByVal body As String) As Outlook.MailItem
        Dim mail As New Outlook.MailItem(App)
        mail.Subject = subject
        mail.Body = body
        mail.Save()
        Return mail
    End Function

    ''' <summary>Opens the item and selects [start, end) in its editor.</summary>
    Public Function OpenAndSelect(ByVal item As Outlook.OutlookItem, ByVal start As Integer, ByVal [end] As Integer) As Word.Document
        item.Display()
        Dim doc As Word.Document = CType(App.ActiveInspector().WordEditor, Word.Document)
        doc.Range(start, [end]).Select()
        Return doc
    End Function

    ''' <summary>The engine's own translation of the text with the pair, as the add-in asks for it.</summary>
    Public Function EngineTranslation(ByVal text As String, Optional ByVal pair As String = "English to Japanese") As String
        Dim engine As New LVXHELPERLib.XlateHelper
        engine.SetEnginePairAndPrefs(pair, "")
        Return engine.SyncTranslate(text)
    End Function

    ''' <summary>Pumps messages until the condition holds or the time is up.</summary>
    Public Function PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 5000) As Boolean
        Dim limit As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        While Not condition() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    ''' <summary>The open window of the given class, if any.</summary>
    Public Function OpenForm(ByVal typeName As String) As Form
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = typeName AndAlso Not f.IsDisposed AndAlso f.Visible)
    End Function

    ''' <summary>True when a control of the window shows the text.</summary>
    Public Function Shows(ByVal form As Form, ByVal text As String) As Boolean
        If form Is Nothing Then Return False
        Dim pending As New Stack(Of Control)
        pending.Push(form)
        While pending.Count > 0
            Dim c As Control = pending.Pop()
            If c IsNot form AndAlso c.Text IsNot Nothing AndAlso c.Text.Contains(text) Then Return True
            For Each child As Control In c.Controls
                pending.Push(child)
            Next
        End While
        Return False
    End Function
End Module

''' <summary>
''' Closes the next modal dialog that opens on this thread and keeps its caption and message
''' (MsgBox shows a form of its own here).
''' </summary>
Public Class DialogCloser
    Implements IDisposable

    Private ReadOnly fTimer As New Timer With {.Interval = 100}
    Private ReadOnly fBefore As Form()
    Public Caption As String
    Public Message As String

    Public Sub New()
        fBefore = Application.OpenForms.Cast(Of Form)().ToArray()
        AddHandler fTimer.Tick, AddressOf Tick
        fTimer.Start()
    End Sub

    Public ReadOnly Property Closed As Boolean
        Get
            Return Caption IsNot Nothing
        End Get
    End Property

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not fBefore.Contains(f) AndAlso f.Modal)
        If dialog Is Nothing Then Return
        fTimer.Stop()
        Caption = dialog.Text
        Dim field As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If field IsNot Nothing Then Message = CStr(field.GetValue(dialog))
        dialog.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        fTimer.Stop()
        fTimer.Dispose()
    End Sub
End Class
