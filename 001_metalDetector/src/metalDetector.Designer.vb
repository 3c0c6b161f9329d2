<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class metalDetector
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        ExitApp()
    End Sub

#Region "Windows Forms Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.SuspendLayout()
        '
        'metalDetector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 696)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 52)

        Me.Menu = Me.mainMenu1
        Me.Name = "metalDetector"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
