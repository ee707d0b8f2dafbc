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
        Me.zedVelocity = New ZedGraph.ZedGraphControl()
        Me.SuspendLayout()
        '
        'zedVelocity
        '
        Me.zedVelocity.Location = New System.Drawing.Point(0, 0)
        Me.zedVelocity.Name = "zedVelocity"
        Me.zedVelocity.ScrollGrace = 0.0R
        Me.zedVelocity.ScrollMaxX = 0.0R
        Me.zedVelocity.ScrollMaxY = 0.0R
        Me.zedVelocity.ScrollMaxY2 = 0.0R
        Me.zedVelocity.ScrollMinX = 0.0R
        Me.zedVelocity.ScrollMinY = 0.0R
        Me.zedVelocity.ScrollMinY2 = 0.0R
        Me.zedVelocity.Size = New System.Drawing.Size(405, 405)
        Me.zedVelocity.TabIndex = 0
        '
        'ctrlProjErrors
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.zedVelocity)
        Me.Name = "ctrlProjErrors"
        Me.Size = New System.Drawing.Size(405, 405)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents zedVelocity As ZedGraph.ZedGraphControl

End Class
