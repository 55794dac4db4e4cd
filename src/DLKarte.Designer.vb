<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DLKarte
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainText = New System.Windows.Forms.RichTextBox()
        Me.TxtStatus = New System.Windows.Forms.TextBox()
        Me.CityList = New System.Windows.Forms.ListView()
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RtfLupe = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'MainText
        '
        Me.MainText.BackColor = System.Drawing.SystemColors.ControlText
        Me.MainText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainText.Cursor = System.Windows.Forms.Cursors.Default
        Me.MainText.DetectUrls = False
        Me.MainText.Font = New System.Drawing.Font("Courier New", 6.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainText.Location = New System.Drawing.Point(0, 0)
        Me.MainText.Name = "MainText"
        Me.MainText.ReadOnly = True
        Me.MainText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.MainText.ShortcutsEnabled = False
        Me.MainText.Size = New System.Drawing.Size(800, 500)
        Me.MainText.TabIndex = 0
        Me.MainText.Text = ""
        '
        'TxtStatus
        '
        Me.TxtStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtStatus.Font = New System.Drawing.Font("Courier New", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtStatus.Location = New System.Drawing.Point(0, 510)
        Me.TxtStatus.MaxLength = 2000
        Me.TxtStatus.Multiline = True
        Me.TxtStatus.Name = "TxtStatus"
        Me.TxtStatus.ReadOnly = True
        Me.TxtStatus.ShortcutsEnabled = False
        Me.TxtStatus.Size = New System.Drawing.Size(750, 50)
        Me.TxtStatus.TabIndex = 1
        Me.TxtStatus.TabStop = False
        '
        'CityList
        '
        Me.CityList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CityList.Location = New System.Drawing.Point(0, 0)
        Me.CityList.MultiSelect = False
        Me.CityList.Name = "CityList"
        Me.CityList.ShowGroups = False
        Me.CityList.Size = New System.Drawing.Size(500, 500)
        Me.CityList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.CityList.TabIndex = 2
        Me.CityList.UseCompatibleStateImageBehavior = False
        Me.CityList.View = System.Windows.Forms.View.List
        Me.CityList.Visible = False
        '
        'ContextMenu
        '
        Me.ContextMenu.Name = "ContextMenu"
        Me.ContextMenu.Size = New System.Drawing.Size(61, 4)
        '
        'RtfLupe
        '
        Me.RtfLupe.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtfLupe.Cursor = System.Windows.Forms.Cursors.Default
        Me.RtfLupe.DetectUrls = False
        Me.RtfLupe.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RtfLupe.Location = New System.Drawing.Point(0, 0)
        Me.RtfLupe.Name = "RtfLupe"
        Me.RtfLupe.ReadOnly = True
        Me.RtfLupe.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RtfLupe.ShortcutsEnabled = False
        Me.RtfLupe.Size = New System.Drawing.Size(500, 500)
        Me.RtfLupe.TabIndex = 3
        Me.RtfLupe.Text = ""
        Me.RtfLupe.Visible = False
        '
        'DLKarte
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(794, 571)
        Me.Controls.Add(Me.RtfLupe)
        Me.Controls.Add(Me.CityList)
        Me.Controls.Add(Me.TxtStatus)
        Me.Controls.Add(Me.MainText)
        Me.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "DLKarte"
        Me.Text = "Deutschlandkarte"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainText As System.Windows.Forms.RichTextBox
    Friend WithEvents TxtStatus As System.Windows.Forms.TextBox
    Friend WithEvents CityList As System.Windows.Forms.ListView
    Friend WithEvents ContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RtfLupe As System.Windows.Forms.RichTextBox
End Class
