#ExternalChecksum("..\..\Analysis\ctrlAnalysisInfo.xaml","{406ea660-64cf-4c82-b6f0-42d48172a799}","55AFB40D62BB9F597C5F9ECF595E43A6")
Imports System
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.TextFormatting
Imports System.Windows.Shell


'''<summary>
'''ctrlAnalysisInfo
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
 System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")>  _
Partial Public Class ctrlAnalysisInfo
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",49)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents radImage As System.Windows.Controls.RadioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",50)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents radVideo As System.Windows.Controls.RadioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",56)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ImageFormat As ctrlImageFormats
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",57)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents VideoFormat As ctrlVideoFormats
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",58)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TrialControl As ctrlTrialControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",62)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ExportData As ctrlExportOptions
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",69)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents LeftCamera As ctrlFileFolderBrowser
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",70)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents RightCamera As ctrlFileFolderBrowser
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",75)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents sldFrame As System.Windows.Controls.Slider
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",76)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblFrameNumber As System.Windows.Controls.Label
    
    #End ExternalSource
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/Check3D;component/analysis/ctrlanalysisinfo.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\Analysis\ctrlAnalysisInfo.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.radImage = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 2) Then
            Me.radVideo = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 3) Then
            Me.ImageFormat = CType(target,ctrlImageFormats)
            Return
        End If
        If (connectionId = 4) Then
            Me.VideoFormat = CType(target,ctrlVideoFormats)
            Return
        End If
        If (connectionId = 5) Then
            Me.TrialControl = CType(target,ctrlTrialControl)
            Return
        End If
        If (connectionId = 6) Then
            Me.ExportData = CType(target,ctrlExportOptions)
            Return
        End If
        If (connectionId = 7) Then
            Me.LeftCamera = CType(target,ctrlFileFolderBrowser)
            Return
        End If
        If (connectionId = 8) Then
            Me.RightCamera = CType(target,ctrlFileFolderBrowser)
            Return
        End If
        If (connectionId = 9) Then
            Me.sldFrame = CType(target,System.Windows.Controls.Slider)
            Return
        End If
        If (connectionId = 10) Then
            Me.lblFrameNumber = CType(target,System.Windows.Controls.Label)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
