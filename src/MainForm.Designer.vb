Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MorphLoaderPanel As System.Windows.Forms.Panel
    Friend WithEvents ConfigurationFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ConfigurationFileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents DeviceNamesLabel As System.Windows.Forms.Label
    Friend WithEvents DeviceNamesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ProgramButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents StatusDisplayLabel As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.MorphLoaderPanel = New System.Windows.Forms.Panel
        Me.StatusDisplayLabel = New System.Windows.Forms.Label
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.ResetButton = New System.Windows.Forms.Button
        Me.ProgramButton = New System.Windows.Forms.Button
        Me.DeviceNamesComboBox = New System.Windows.Forms.ComboBox
        Me.DeviceNamesLabel = New System.Windows.Forms.Label
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.ConfigurationFileNameTextBox = New System.Windows.Forms.TextBox
        Me.ConfigurationFileNameLabel = New System.Windows.Forms.Label
        Me.MorphLoaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MorphLoaderPanel
        '
        Me.MorphLoaderPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MorphLoaderPanel.Controls.Add(Me.StatusDisplayLabel)
        Me.MorphLoaderPanel.Controls.Add(Me.StatusLabel)
        Me.MorphLoaderPanel.Controls.Add(Me.ResetButton)
        Me.MorphLoaderPanel.Controls.Add(Me.ProgramButton)
        Me.MorphLoaderPanel.Controls.Add(Me.DeviceNamesComboBox)
        Me.MorphLoaderPanel.Controls.Add(Me.DeviceNamesLabel)
        Me.MorphLoaderPanel.Controls.Add(Me.BrowseButton)
        Me.MorphLoaderPanel.Controls.Add(Me.ConfigurationFileNameTextBox)
        Me.MorphLoaderPanel.Controls.Add(Me.ConfigurationFileNameLabel)
        Me.MorphLoaderPanel.Location = New System.Drawing.Point(8, 8)
        Me.MorphLoaderPanel.Name = "MorphLoaderPanel"
        Me.MorphLoaderPanel.Size = New System.Drawing.Size(328, 200)
        Me.MorphLoaderPanel.TabIndex = 0
        '
        'StatusDisplayLabel
        '
        Me.StatusDisplayLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusDisplayLabel.Location = New System.Drawing.Point(80, 152)
        Me.StatusDisplayLabel.Name = "StatusDisplayLabel"
        Me.StatusDisplayLabel.Size = New System.Drawing.Size(232, 23)
        Me.StatusDisplayLabel.TabIndex = 8
        '
        'StatusLabel
        '
        Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(16, 152)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(64, 23)
        Me.StatusLabel.TabIndex = 7
        Me.StatusLabel.Text = "Status:"
        '
        'ResetButton
        '
        Me.ResetButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResetButton.Location = New System.Drawing.Point(128, 112)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.TabIndex = 6
        Me.ResetButton.Text = "Reset"
        '
        'ProgramButton
        '
        Me.ProgramButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgramButton.Location = New System.Drawing.Point(32, 112)
        Me.ProgramButton.Name = "ProgramButton"
        Me.ProgramButton.TabIndex = 5
        Me.ProgramButton.Text = "Program"
        '
        'DeviceNamesComboBox
        '
        Me.DeviceNamesComboBox.Location = New System.Drawing.Point(16, 80)
        Me.DeviceNamesComboBox.Name = "DeviceNamesComboBox"
        Me.DeviceNamesComboBox.Size = New System.Drawing.Size(200, 21)
        Me.DeviceNamesComboBox.TabIndex = 4
        '
        'DeviceNamesLabel
        '
        Me.DeviceNamesLabel.Location = New System.Drawing.Point(16, 64)
        Me.DeviceNamesLabel.Name = "DeviceNamesLabel"
        Me.DeviceNamesLabel.Size = New System.Drawing.Size(100, 16)
        Me.DeviceNamesLabel.TabIndex = 3
        Me.DeviceNamesLabel.Text = "Device Names:"
        '
        'BrowseButton
        '
        Me.BrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BrowseButton.Location = New System.Drawing.Point(232, 32)
        Me.BrowseButton.Name = "BrowseButton"
        Me.BrowseButton.TabIndex = 2
        Me.BrowseButton.Text = "Browse"
        '
        'ConfigurationFileNameTextBox
        '
        Me.ConfigurationFileNameTextBox.Location = New System.Drawing.Point(16, 32)
        Me.ConfigurationFileNameTextBox.Name = "ConfigurationFileNameTextBox"
        Me.ConfigurationFileNameTextBox.Size = New System.Drawing.Size(200, 20)
        Me.ConfigurationFileNameTextBox.TabIndex = 1
        Me.ConfigurationFileNameTextBox.Text = "*.RBF"
        Me.ConfigurationFileNameTextBox.WordWrap = False
        '
        'ConfigurationFileNameLabel
        '
        Me.ConfigurationFileNameLabel.Location = New System.Drawing.Point(16, 16)
        Me.ConfigurationFileNameLabel.Name = "ConfigurationFileNameLabel"
        Me.ConfigurationFileNameLabel.Size = New System.Drawing.Size(192, 16)
        Me.ConfigurationFileNameLabel.TabIndex = 0
        Me.ConfigurationFileNameLabel.Text = "Configuration File name for loading:"
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(346, 215)
        Me.Controls.Add(Me.MorphLoaderPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Morph-IC Configuration Data Loader V1.0"
        Me.MorphLoaderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
