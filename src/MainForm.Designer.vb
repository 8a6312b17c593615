Partial Class MainForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Designer variable used to keep track of non-visual components.
	''' </summary>
	Private components As System.ComponentModel.IContainer
	
	''' <summary>
	''' Disposes resources used by the form.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	Private Sub InitializeComponent()
		Me.cmdLoad = New System.Windows.Forms.Button
		Me.txtFileName = New System.Windows.Forms.TextBox
		Me.chkWotC = New System.Windows.Forms.CheckBox
		Me.SuspendLayout()
		'
		'cmdLoad
		'
		Me.cmdLoad.Location = New System.Drawing.Point(187, 39)
		Me.cmdLoad.Name = "cmdLoad"
		Me.cmdLoad.Size = New System.Drawing.Size(98, 32)
		Me.cmdLoad.TabIndex = 0
		Me.cmdLoad.Text = "Process File"
		Me.cmdLoad.UseVisualStyleBackColor = True
		AddHandler Me.cmdLoad.Click, AddressOf Me.CmdLoadClick
		'
		'txtFileName
		'
		Me.txtFileName.Location = New System.Drawing.Point(12, 12)
		Me.txtFileName.Name = "txtFileName"
		Me.txtFileName.Size = New System.Drawing.Size(273, 21)
		Me.txtFileName.TabIndex = 1
		'
		'chkWotC
		'
		Me.chkWotC.Checked = True
		Me.chkWotC.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkWotC.Location = New System.Drawing.Point(12, 39)
		Me.chkWotC.Name = "chkWotC"
		Me.chkWotC.Size = New System.Drawing.Size(107, 26)
		Me.chkWotC.TabIndex = 2
		Me.chkWotC.Text = "Wizard's Board?"
		Me.chkWotC.UseVisualStyleBackColor = True
		'
		'MainForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(291, 78)
		Me.Controls.Add(Me.chkWotC)
		Me.Controls.Add(Me.txtFileName)
		Me.Controls.Add(Me.cmdLoad)
		Me.Name = "MainForm"
		Me.Text = "mtgoLeagueExporter"
		AddHandler Load, AddressOf Me.MainFormLoad
		Me.ResumeLayout(False)
		Me.PerformLayout

	End Sub
	Private chkWotC As System.Windows.Forms.CheckBox
	Private txtFileName As System.Windows.Forms.TextBox
	Private cmdLoad As System.Windows.Forms.Button
	
End Class
