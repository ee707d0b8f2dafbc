Option Strict Off
Option Explicit On

'''<summary>
'''frmCalibrationSetupDetails
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
Partial Public Class frmCalibrationSetupDetails
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents BoardDetails As Check3Dcore.ctrlBoardDetails
    
    Friend WithEvents ImageFormats As ctrlImageFormats
    
    Friend WithEvents CameraFolders As ctrlCameraFolder
    
    Friend WithEvents cmdLastKnownValues As System.Windows.Controls.Button
    
    Friend WithEvents cmdCancel As System.Windows.Controls.Button
    
    Friend WithEvents cmdProceed As System.Windows.Controls.Button
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/Check3D;component/calibration/setup/frmcalibrationsetupdetails.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\calibration\setup\frmCalibrationSetupDetails.xaml",16)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Overloads Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.BoardDetails = CType(target,Check3Dcore.ctrlBoardDetails)
            Return
        End If
        If (connectionId = 2) Then
            Me.ImageFormats = CType(target,ctrlImageFormats)
            Return
        End If
        If (connectionId = 3) Then
            Me.CameraFolders = CType(target,ctrlCameraFolder)
            Return
        End If
        If (connectionId = 4) Then
            Me.cmdLastKnownValues = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 5) Then
            Me.cmdCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 6) Then
            Me.cmdProceed = CType(target,System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
