<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        MenuStrip1 = New MenuStrip()
        miEinstellungen = New ToolStripMenuItem()
        CheckUpdate = New ToolStripMenuItem()
        tcBrowsers = New TabControl()
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Items.AddRange(New ToolStripItem() {miEinstellungen, CheckUpdate})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New Size(1024, 24)
        MenuStrip1.TabIndex = 0
        ' 
        ' miEinstellungen
        ' 
        miEinstellungen.Name = "miEinstellungen"
        miEinstellungen.Size = New Size(61, 20)
        miEinstellungen.Text = "Settings"
        ' 
        ' CheckUpdate
        ' 
        CheckUpdate.Name = "CheckUpdate"
        CheckUpdate.Size = New Size(115, 20)
        CheckUpdate.Text = "Check for Updates"
        ' 
        ' tcBrowsers
        ' 
        tcBrowsers.Dock = DockStyle.Fill
        tcBrowsers.Location = New Point(0, 24)
        tcBrowsers.Name = "tcBrowsers"
        tcBrowsers.SelectedIndex = 0
        tcBrowsers.Size = New Size(1024, 696)
        tcBrowsers.TabIndex = 1
        ' 
        ' MainForm
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1024, 720)
        Controls.Add(tcBrowsers)
        Controls.Add(MenuStrip1)
        MainMenuStrip = MenuStrip1
        Name = "MainForm"
        StartPosition = FormStartPosition.CenterScreen
        Text = "TBMlog"
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents miEinstellungen As ToolStripMenuItem
    Friend WithEvents CheckUpdate As ToolStripMenuItem
    Friend WithEvents tcBrowsers As TabControl
End Class
