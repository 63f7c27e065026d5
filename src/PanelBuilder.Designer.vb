Partial Public Class PanelBuilder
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents wb As AxSHDocVw.AxWebBrowser
    Friend WithEvents txtPanelFile As System.Windows.Forms.TextBox
    Friend WithEvents txtConnStr As System.Windows.Forms.TextBox
    Friend WithEvents txtPanelID As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PanelBuilder))
        Me.wb = New AxSHDocVw.AxWebBrowser
        Me.txtPanelFile = New System.Windows.Forms.TextBox
        Me.txtConnStr = New System.Windows.Forms.TextBox
        Me.txtPanelID = New System.Windows.Forms.TextBox
        CType(Me.wb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'wb
        '
        Me.wb.Enabled = True
        Me.wb.OcxState = CType(resources.GetObject("wb.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wb.Size = New System.Drawing.Size(324, 166)
        Me.wb.TabIndex = 0
        '
        'txtPanelFile
        '
        Me.txtPanelFile.Location = New System.Drawing.Point(24, 184)
        Me.txtPanelFile.Name = "txtPanelFile"
        Me.txtPanelFile.TabIndex = 1
        Me.txtPanelFile.Text = ""
        Me.txtPanelFile.Visible = False
        '
        'txtConnStr
        '
        Me.txtConnStr.Location = New System.Drawing.Point(24, 216)
        Me.txtConnStr.Name = "txtConnStr"
        Me.txtConnStr.TabIndex = 2
        Me.txtConnStr.Text = ""
        Me.txtConnStr.Visible = False
        '
        'txtPanelID
        '
        Me.txtPanelID.Location = New System.Drawing.Point(24, 248)
        Me.txtPanelID.Name = "txtPanelID"
        Me.txtPanelID.TabIndex = 3
        Me.txtPanelID.Text = ""
        Me.txtPanelID.Visible = False
        '
        'PanelBuilder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(720, 533)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtPanelID, Me.txtConnStr, Me.txtPanelFile, Me.wb})
        Me.MinimizeBox = False
        Me.Name = "PanelBuilder"
        Me.Text = "Bellevia PanelBuilder"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.wb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
