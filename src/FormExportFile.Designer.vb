<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormExportFile
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GrpPreProcessed = New System.Windows.Forms.GroupBox
        Me.LabPartsNotExported = New System.Windows.Forms.Label
        Me.TxtPartsNotToExport = New System.Windows.Forms.TextBox
        Me.LabPartsToExport = New System.Windows.Forms.Label
        Me.TxtPartsToExport = New System.Windows.Forms.TextBox
        Me.LabNetworkName = New System.Windows.Forms.Label
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.LabFileName = New System.Windows.Forms.Label
        Me.TxtFileName = New System.Windows.Forms.TextBox
        Me.BtnFileName = New System.Windows.Forms.Button
        Me.LabCountry = New System.Windows.Forms.Label
        Me.CmbCountry = New System.Windows.Forms.ComboBox
        Me.GrpPreProcessed.SuspendLayout()
        Me.SuspendLayout()
        '
        'GrpPreProcessed
        '
        Me.GrpPreProcessed.Controls.Add(Me.LabPartsNotExported)
        Me.GrpPreProcessed.Controls.Add(Me.TxtPartsNotToExport)
        Me.GrpPreProcessed.Controls.Add(Me.LabPartsToExport)
        Me.GrpPreProcessed.Controls.Add(Me.TxtPartsToExport)
        Me.GrpPreProcessed.Controls.Add(Me.LabNetworkName)
        Me.GrpPreProcessed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpPreProcessed.Location = New System.Drawing.Point(16, 13)
        Me.GrpPreProcessed.Name = "GrpPreProcessed"
        Me.GrpPreProcessed.Size = New System.Drawing.Size(429, 406)
        Me.GrpPreProcessed.TabIndex = 0
        Me.GrpPreProcessed.TabStop = False
        Me.GrpPreProcessed.Text = "*Preprocessed Data Report"
        '
        'LabPartsNotExported
        '
        Me.LabPartsNotExported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabPartsNotExported.Location = New System.Drawing.Point(17, 236)
        Me.LabPartsNotExported.Name = "LabPartsNotExported"
        Me.LabPartsNotExported.Size = New System.Drawing.Size(395, 18)
        Me.LabPartsNotExported.TabIndex = 4
        Me.LabPartsNotExported.Text = "*List of Parts NOT to be Exported:"
        '
        'TxtPartsNotToExport
        '
        Me.TxtPartsNotToExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPartsNotToExport.Location = New System.Drawing.Point(18, 257)
        Me.TxtPartsNotToExport.Multiline = True
        Me.TxtPartsNotToExport.Name = "TxtPartsNotToExport"
        Me.TxtPartsNotToExport.ReadOnly = True
        Me.TxtPartsNotToExport.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtPartsNotToExport.Size = New System.Drawing.Size(393, 135)
        Me.TxtPartsNotToExport.TabIndex = 3
        '
        'LabPartsToExport
        '
        Me.LabPartsToExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabPartsToExport.Location = New System.Drawing.Point(17, 61)
        Me.LabPartsToExport.Name = "LabPartsToExport"
        Me.LabPartsToExport.Size = New System.Drawing.Size(395, 18)
        Me.LabPartsToExport.TabIndex = 2
        Me.LabPartsToExport.Text = "*List of Branches and Parts to be Exported:"
        '
        'TxtPartsToExport
        '
        Me.TxtPartsToExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPartsToExport.Location = New System.Drawing.Point(18, 82)
        Me.TxtPartsToExport.Multiline = True
        Me.TxtPartsToExport.Name = "TxtPartsToExport"
        Me.TxtPartsToExport.ReadOnly = True
        Me.TxtPartsToExport.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtPartsToExport.Size = New System.Drawing.Size(393, 135)
        Me.TxtPartsToExport.TabIndex = 1
        '
        'LabNetworkName
        '
        Me.LabNetworkName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabNetworkName.Location = New System.Drawing.Point(17, 30)
        Me.LabNetworkName.Name = "LabNetworkName"
        Me.LabNetworkName.Size = New System.Drawing.Size(395, 18)
        Me.LabNetworkName.TabIndex = 0
        Me.LabNetworkName.Text = "*Selected Network: "
        '
        'BtnOK
        '
        Me.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOK.Location = New System.Drawing.Point(302, 510)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(69, 23)
        Me.BtnOK.TabIndex = 1
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(377, 510)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(69, 23)
        Me.BtnCancel.TabIndex = 2
        Me.BtnCancel.Text = "Cancel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'LabFileName
        '
        Me.LabFileName.AutoSize = True
        Me.LabFileName.Location = New System.Drawing.Point(12, 448)
        Me.LabFileName.Name = "LabFileName"
        Me.LabFileName.Size = New System.Drawing.Size(30, 13)
        Me.LabFileName.TabIndex = 3
        Me.LabFileName.Text = "*File:"
        '
        'TxtFileName
        '
        Me.TxtFileName.Location = New System.Drawing.Point(65, 446)
        Me.TxtFileName.Name = "TxtFileName"
        Me.TxtFileName.Size = New System.Drawing.Size(350, 20)
        Me.TxtFileName.TabIndex = 4
        '
        'BtnFileName
        '
        Me.BtnFileName.Location = New System.Drawing.Point(420, 444)
        Me.BtnFileName.Name = "BtnFileName"
        Me.BtnFileName.Size = New System.Drawing.Size(24, 23)
        Me.BtnFileName.TabIndex = 5
        Me.BtnFileName.Text = "..."
        '
        'LabCountry
        '
        Me.LabCountry.AutoSize = True
        Me.LabCountry.Location = New System.Drawing.Point(12, 479)
        Me.LabCountry.Name = "LabCountry"
        Me.LabCountry.Size = New System.Drawing.Size(50, 13)
        Me.LabCountry.TabIndex = 6
        Me.LabCountry.Text = "*Country:"
        '
        'CmbCountry
        '
        Me.CmbCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCountry.FormattingEnabled = True
        Me.CmbCountry.Items.AddRange(New Object() {"UK", "US", "INTERNATIONAL"})
        Me.CmbCountry.Location = New System.Drawing.Point(65, 475)
        Me.CmbCountry.Name = "CmbCountry"
        Me.CmbCountry.Size = New System.Drawing.Size(217, 21)
        Me.CmbCountry.TabIndex = 7
        '
        'FormExportFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 545)
        Me.Controls.Add(Me.CmbCountry)
        Me.Controls.Add(Me.LabCountry)
        Me.Controls.Add(Me.BtnFileName)
        Me.Controls.Add(Me.TxtFileName)
        Me.Controls.Add(Me.LabFileName)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.GrpPreProcessed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(474, 584)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(474, 584)
        Me.Name = "FormExportFile"
        Me.Text = "*Export Pipe Network to MD SWS/FWS/MDX File"
        Me.GrpPreProcessed.ResumeLayout(False)
        Me.GrpPreProcessed.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GrpPreProcessed As System.Windows.Forms.GroupBox
    Friend WithEvents LabNetworkName As System.Windows.Forms.Label
    Friend WithEvents LabPartsToExport As System.Windows.Forms.Label
    Friend WithEvents TxtPartsToExport As System.Windows.Forms.TextBox
    Friend WithEvents LabPartsNotExported As System.Windows.Forms.Label
    Friend WithEvents TxtPartsNotToExport As System.Windows.Forms.TextBox
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents LabFileName As System.Windows.Forms.Label
    Friend WithEvents TxtFileName As System.Windows.Forms.TextBox
    Friend WithEvents BtnFileName As System.Windows.Forms.Button
    Friend WithEvents LabCountry As System.Windows.Forms.Label
    Friend WithEvents CmbCountry As System.Windows.Forms.ComboBox
End Class
