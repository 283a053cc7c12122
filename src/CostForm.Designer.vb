<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CostForm
    Inherits System.Windows.Forms.UserControl
#Region "Windows Form Designer generated code "
<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
	MyBase.New()
	'This call is required by the Windows Form Designer.
	InitializeComponent()
	UserControl_Initialize()
End Sub
<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
    If Disposing Then
        If Not components Is Nothing Then
            components.Dispose()
        End If
    End If
    MyBase.Dispose(Disposing)
End Sub
'Required by the Windows Form Designer
Private components As System.ComponentModel.IContainer
Public ToolTip1 As System.Windows.Forms.ToolTip
Friend WithEvents TextWindow As System.Windows.Forms.RichTextBox
Friend WithEvents LoadAU As System.Windows.Forms.Button
Friend WithEvents RefreshData As System.Windows.Forms.Button
Friend WithEvents Close_Renamed As System.Windows.Forms.Button
'NOTE: The following procedure is required by the Windows Form Designer
'It can be modified using the Windows Form Designer.
'Do not modify it using the code editor.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CostForm))
    Me.components = New System.ComponentModel.Container()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.TextWindow = New System.Windows.Forms.RichTextBox()
    Me.LoadAU = New System.Windows.Forms.Button()
    Me.RefreshData = New System.Windows.Forms.Button()
    Me.Close_Renamed = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    Me.ToolTip1.Active = True
    Me.ClientSize = New System.Drawing.Size(451, 413)
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Name = "CostForm"
    Me.TextWindow.Size = New System.Drawing.Size(353, 377)
    Me.TextWindow.Location = New System.Drawing.Point(8, 8)
    Me.TextWindow.TabIndex = 3
    Me.TextWindow.Enabled = True
    Me.TextWindow.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
    Me.TextWindow.Rtf = resources.GetString("TextWindow.TextRTF")
    Me.TextWindow.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.TextWindow.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TextWindow.Name = "TextWindow"
    Me.LoadAU.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.LoadAU.Text = "Load AU"
    Me.LoadAU.Size = New System.Drawing.Size(73, 41)
    Me.LoadAU.Location = New System.Drawing.Point(368, 112)
    Me.LoadAU.TabIndex = 2
    Me.LoadAU.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.LoadAU.BackColor = System.Drawing.SystemColors.Control
    Me.LoadAU.CausesValidation = True
    Me.LoadAU.Enabled = True
    Me.LoadAU.ForeColor = System.Drawing.SystemColors.ControlText
    Me.LoadAU.Cursor = System.Windows.Forms.Cursors.Default
    Me.LoadAU.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.LoadAU.TabStop = True
    Me.LoadAU.Name = "LoadAU"
    Me.RefreshData.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.RefreshData.Text = "Test"
    Me.RefreshData.Size = New System.Drawing.Size(73, 33)
    Me.RefreshData.Location = New System.Drawing.Point(368, 24)
    Me.RefreshData.TabIndex = 1
    Me.RefreshData.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.RefreshData.BackColor = System.Drawing.SystemColors.Control
    Me.RefreshData.CausesValidation = True
    Me.RefreshData.Enabled = True
    Me.RefreshData.ForeColor = System.Drawing.SystemColors.ControlText
    Me.RefreshData.Cursor = System.Windows.Forms.Cursors.Default
    Me.RefreshData.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.RefreshData.TabStop = True
    Me.RefreshData.Name = "RefreshData"
    Me.Close_Renamed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.Close_Renamed.Text = "Close"
    Me.Close_Renamed.Size = New System.Drawing.Size(73, 33)
    Me.Close_Renamed.Location = New System.Drawing.Point(368, 64)
    Me.Close_Renamed.TabIndex = 0
    Me.Close_Renamed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Close_Renamed.BackColor = System.Drawing.SystemColors.Control
    Me.Close_Renamed.CausesValidation = True
    Me.Close_Renamed.Enabled = True
    Me.Close_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Close_Renamed.Cursor = System.Windows.Forms.Cursors.Default
    Me.Close_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Close_Renamed.TabStop = True
    Me.Close_Renamed.Name = "Close_Renamed"
    Me.Controls.Add(TextWindow)
    Me.Controls.Add(LoadAU)
    Me.Controls.Add(RefreshData)
    Me.Controls.Add(Close_Renamed)
    Me.ResumeLayout(False)
    Me.PerformLayout()
End Sub
#End Region 
End Class
