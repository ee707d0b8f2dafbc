<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlProjErrors
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.zedMain = New ZedGraph.ZedGraphControl()
        Me.SuspendLayout()
        '
        'zedMain
        '
        Me.zedMain.Location = New System.Drawing.Point(0, 0)
        Me.zedMain.Name = "zedMain"
        Me.zedMain.ScrollGrace = 0.0R
        Me.zedMain.ScrollMaxX = 0.0R
        Me.zedMain.ScrollMaxY = 0.0R
        Me.zedMain.ScrollMaxY2 = 0.0R
        Me.zedMain.ScrollMinX = 0.0R
        Me.zedMain.ScrollMinY = 0.0R
        Me.zedMain.ScrollMinY2 = 0.0R
        Me.zedMain.Size = New System.Drawing.Size(405, 405)
        Me.zedMain.TabIndex = 0
        '
        'ctrlProjErrors
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.zedMain)
        Me.Name = "ctrlProjErrors"
        Me.Size = New System.Drawing.Size(405, 405)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents zedMain As ZedGraph.ZedGraphControl

End Class
