Option Strict On
Option Explicit On

Imports Microsoft.Office.Tools.Ribbon
Imports System.Collections.Generic
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core


<System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"),  _
 System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Partial Friend NotInheritable Class Globals
    
    Private Shared _factory As Microsoft.Office.Tools.Outlook.Factory
    
    Private Shared _ThisRibbonCollection As ThisRibbonCollection
    
    Private Shared _ThisFormRegionCollection As ThisFormRegionCollection
    
    Private Sub New()
        MyBase.New
    End Sub
    
    Friend Shared WithEvents ThisAddIn As ThisAddIn
    
    Friend Shared Property Factory() As Microsoft.Office.Tools.Outlook.Factory
        Get
            Return _factory
        End Get
        Set
            If (_factory Is Nothing) Then
                _factory = value
                Return
            End If
            Throw New System.NotSupportedException
        End Set
    End Property
    
    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            If (_ThisRibbonCollection Is Nothing) Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory)
            End If
            Return _ThisRibbonCollection
        End Get
    End Property
    
    Friend Shared ReadOnly Property FormRegions() As ThisFormRegionCollection
        Get
            If (_ThisFormRegionCollection Is Nothing) Then
                _ThisFormRegionCollection = New ThisFormRegionCollection(Globals.ThisAddIn.GetFormRegions)
            End If
            Return _ThisFormRegionCollection
        End Get
    End Property
End Class

<System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")>  _
Partial Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
    
    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
    
    Friend Default ReadOnly Property Item(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(inspector)
        End Get
    End Property
    
    Friend Default ReadOnly Property Item(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(explorer)
        End Get
    End Property
End Class

<System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Partial Friend NotInheritable Class ThisFormRegionCollection
    Inherits FormRegionCollectionBase
    
    Public Sub New(ByVal list As IList(Of IFormRegion))
        MyBase.New(list)
    End Sub
    
    Friend Default ReadOnly Property Item(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As WindowFormRegionCollection
        Get
            Return CType(Globals.ThisAddIn.GetFormRegions(explorer, GetType(WindowFormRegionCollection)),WindowFormRegionCollection)
        End Get
    End Property
    
    Friend Default ReadOnly Property Item(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As WindowFormRegionCollection
        Get
            Return CType(Globals.ThisAddIn.GetFormRegions(inspector, GetType(WindowFormRegionCollection)),WindowFormRegionCollection)
        End Get
    End Property
End Class

<System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Partial Friend NotInheritable Class WindowFormRegionCollection
    Inherits FormRegionCollectionBase
    
    Public Sub New(ByVal list As IList(Of IFormRegion))
        MyBase.New(list)
    End Sub
End Class
