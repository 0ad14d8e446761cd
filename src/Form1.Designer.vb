<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Test1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Test2StripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Test2StartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Test2StopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Test3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Test4ObjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListBox = New System.Windows.Forms.ListBox()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(693, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Test1ToolStripMenuItem, Me.Test2StripMenuItem, Me.Test3ToolStripMenuItem, Me.Test4ObjectToolStripMenuItem, Me.ToolStripSeparator1, Me.BeendenToolStripMenuItem})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.DateiToolStripMenuItem.Text = "&Datei"
        '
        'Test1ToolStripMenuItem
        '
        Me.Test1ToolStripMenuItem.Name = "Test1ToolStripMenuItem"
        Me.Test1ToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.Test1ToolStripMenuItem.Text = "&Test 1 Einfach"
        '
        'Test2StripMenuItem
        '
        Me.Test2StripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Test2StartToolStripMenuItem, Me.Test2StopToolStripMenuItem})
        Me.Test2StripMenuItem.Name = "Test2StripMenuItem"
        Me.Test2StripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.Test2StripMenuItem.Text = "&Test 2 Callback"
        '
        'Test2StartToolStripMenuItem
        '
        Me.Test2StartToolStripMenuItem.Name = "Test2StartToolStripMenuItem"
        Me.Test2StartToolStripMenuItem.Size = New System.Drawing.Size(109, 22)
        Me.Test2StartToolStripMenuItem.Text = "&Start"
        '
        'Test2StopToolStripMenuItem
        '
        Me.Test2StopToolStripMenuItem.Name = "Test2StopToolStripMenuItem"
        Me.Test2StopToolStripMenuItem.Size = New System.Drawing.Size(109, 22)
        Me.Test2StopToolStripMenuItem.Text = "Sto&p"
        '
        'Test3ToolStripMenuItem
        '
        Me.Test3ToolStripMenuItem.Name = "Test3ToolStripMenuItem"
        Me.Test3ToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.Test3ToolStripMenuItem.Text = "Test 3 ReadItems"
        '
        'Test4ObjectToolStripMenuItem
        '
        Me.Test4ObjectToolStripMenuItem.Name = "Test4ObjectToolStripMenuItem"
        Me.Test4ObjectToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.Test4ObjectToolStripMenuItem.Text = "Test 4 WriteItems"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(168, 6)
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.BeendenToolStripMenuItem.Text = "Be&enden"
        '
        'ListBox
        '
        Me.ListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox.FormattingEnabled = True
        Me.ListBox.Location = New System.Drawing.Point(0, 24)
        Me.ListBox.Name = "ListBox"
        Me.ListBox.Size = New System.Drawing.Size(693, 420)
        Me.ListBox.TabIndex = 1
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(693, 446)
        Me.Controls.Add(Me.ListBox)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "OPC Testclient"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DateiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Test1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BeendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Test2StripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Test2StartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Test2StopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Test3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Test4ObjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListBox As System.Windows.Forms.ListBox

End Class
