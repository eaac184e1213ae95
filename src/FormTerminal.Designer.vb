<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTerminal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTerminal))
        Me.ComboBoxDeviceName = New System.Windows.Forms.ComboBox
        Me.btnRead = New System.Windows.Forms.Button
        Me.BtnWrite = New System.Windows.Forms.Button
        Me.ComPort = New Winsoft.ComPort.ComPort(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.TimerRead1 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRead2 = New System.Windows.Forms.Timer(Me.components)
        Me.txtCom = New System.Windows.Forms.TextBox
        Me.TimerUpdate1 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerUpdate2 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerUpdate3 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerUpdate4 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerUpdate5 = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.btnSaveCert = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.tablelayoutpanelMAIN = New System.Windows.Forms.TableLayoutPanel
        Me.tablelayoutpanelStatus = New System.Windows.Forms.TableLayoutPanel
        Me.lblStatusCopyText = New System.Windows.Forms.Label
        Me.lblStatusRead = New System.Windows.Forms.Label
        Me.lblStatusWrite = New System.Windows.Forms.Label
        Me.cbxConnectedState = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.tablelayoutpanelCOMPORT = New System.Windows.Forms.TableLayoutPanel
        CType(Me.ComPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tablelayoutpanelMAIN.SuspendLayout()
        Me.tablelayoutpanelStatus.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.tablelayoutpanelCOMPORT.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComboBoxDeviceName
        '
        Me.ComboBoxDeviceName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxDeviceName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDeviceName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ComboBoxDeviceName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ComboBoxDeviceName.FormattingEnabled = True
        Me.ComboBoxDeviceName.Location = New System.Drawing.Point(6, 47)
        Me.ComboBoxDeviceName.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.ComboBoxDeviceName.Name = "ComboBoxDeviceName"
        Me.ComboBoxDeviceName.Size = New System.Drawing.Size(349, 34)
        Me.ComboBoxDeviceName.Sorted = True
        Me.ComboBoxDeviceName.TabIndex = 11
        '
        'btnRead
        '
        Me.btnRead.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnRead.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.btnRead.Location = New System.Drawing.Point(1101, 6)
        Me.btnRead.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(355, 111)
        Me.btnRead.TabIndex = 14
        Me.btnRead.Text = "Read Certificate"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'BtnWrite
        '
        Me.BtnWrite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnWrite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.BtnWrite.Location = New System.Drawing.Point(6, 6)
        Me.BtnWrite.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.BtnWrite.Name = "BtnWrite"
        Me.BtnWrite.Size = New System.Drawing.Size(353, 111)
        Me.BtnWrite.TabIndex = 15
        Me.BtnWrite.Text = "Update Certificate"
        Me.BtnWrite.UseVisualStyleBackColor = True
        '
        'ComPort
        '
        Me.ComPort.BaudRate = 115200
        Me.ComPort.BufferSizes.Input = 8192
        Me.ComPort.DataBits = Winsoft.ComPort.DataBits.db8
        Me.ComPort.Parity = Winsoft.ComPort.Parity.None
        Me.ComPort.StopBits = Winsoft.ComPort.StopBits.One
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label2.Location = New System.Drawing.Point(6, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(349, 41)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Com Port"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TimerRead1
        '
        Me.TimerRead1.Interval = 1000
        '
        'TimerRead2
        '
        Me.TimerRead2.Interval = 1000
        '
        'txtCom
        '
        Me.txtCom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCom.Font = New System.Drawing.Font("Courier New", 8.1!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCom.Location = New System.Drawing.Point(6, 302)
        Me.txtCom.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.txtCom.Multiline = True
        Me.txtCom.Name = "txtCom"
        Me.txtCom.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCom.Size = New System.Drawing.Size(1454, 496)
        Me.txtCom.TabIndex = 34
        Me.txtCom.WordWrap = False
        '
        'TimerUpdate1
        '
        Me.TimerUpdate1.Interval = 1000
        '
        'TimerUpdate2
        '
        Me.TimerUpdate2.Interval = 1000
        '
        'TimerUpdate3
        '
        Me.TimerUpdate3.Interval = 1000
        '
        'TimerUpdate4
        '
        Me.TimerUpdate4.Interval = 2000
        '
        'btnSaveCert
        '
        Me.btnSaveCert.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSaveCert.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.btnSaveCert.Location = New System.Drawing.Point(736, 6)
        Me.btnSaveCert.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btnSaveCert.Name = "btnSaveCert"
        Me.btnSaveCert.Size = New System.Drawing.Size(353, 111)
        Me.btnSaveCert.TabIndex = 36
        Me.btnSaveCert.Text = "Save Certificate"
        Me.btnSaveCert.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(6, 6)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1454, 157)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 29
        Me.PictureBox1.TabStop = False
        '
        'tablelayoutpanelMAIN
        '
        Me.tablelayoutpanelMAIN.ColumnCount = 1
        Me.tablelayoutpanelMAIN.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tablelayoutpanelMAIN.Controls.Add(Me.tablelayoutpanelStatus, 0, 3)
        Me.tablelayoutpanelMAIN.Controls.Add(Me.TableLayoutPanel3, 0, 1)
        Me.tablelayoutpanelMAIN.Controls.Add(Me.PictureBox1, 0, 0)
        Me.tablelayoutpanelMAIN.Controls.Add(Me.txtCom, 0, 2)
        Me.tablelayoutpanelMAIN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tablelayoutpanelMAIN.Location = New System.Drawing.Point(0, 0)
        Me.tablelayoutpanelMAIN.Margin = New System.Windows.Forms.Padding(2)
        Me.tablelayoutpanelMAIN.Name = "tablelayoutpanelMAIN"
        Me.tablelayoutpanelMAIN.RowCount = 4
        Me.tablelayoutpanelMAIN.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tablelayoutpanelMAIN.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.tablelayoutpanelMAIN.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tablelayoutpanelMAIN.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.tablelayoutpanelMAIN.Size = New System.Drawing.Size(1466, 848)
        Me.tablelayoutpanelMAIN.TabIndex = 37
        '
        'tablelayoutpanelStatus
        '
        Me.tablelayoutpanelStatus.ColumnCount = 4
        Me.tablelayoutpanelStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tablelayoutpanelStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tablelayoutpanelStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.tablelayoutpanelStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.tablelayoutpanelStatus.Controls.Add(Me.lblStatusCopyText, 2, 0)
        Me.tablelayoutpanelStatus.Controls.Add(Me.lblStatusRead, 0, 0)
        Me.tablelayoutpanelStatus.Controls.Add(Me.lblStatusWrite, 1, 0)
        Me.tablelayoutpanelStatus.Controls.Add(Me.cbxConnectedState, 3, 0)
        Me.tablelayoutpanelStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tablelayoutpanelStatus.Location = New System.Drawing.Point(2, 806)
        Me.tablelayoutpanelStatus.Margin = New System.Windows.Forms.Padding(2)
        Me.tablelayoutpanelStatus.Name = "tablelayoutpanelStatus"
        Me.tablelayoutpanelStatus.RowCount = 1
        Me.tablelayoutpanelStatus.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tablelayoutpanelStatus.Size = New System.Drawing.Size(1462, 40)
        Me.tablelayoutpanelStatus.TabIndex = 41
        '
        'lblStatusCopyText
        '
        Me.lblStatusCopyText.AutoSize = True
        Me.lblStatusCopyText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatusCopyText.Location = New System.Drawing.Point(878, 0)
        Me.lblStatusCopyText.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatusCopyText.Name = "lblStatusCopyText"
        Me.lblStatusCopyText.Size = New System.Drawing.Size(507, 40)
        Me.lblStatusCopyText.TabIndex = 40
        Me.lblStatusCopyText.Text = "Click to Copy Communications"
        Me.lblStatusCopyText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStatusRead
        '
        Me.lblStatusRead.AutoSize = True
        Me.lblStatusRead.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatusRead.Location = New System.Drawing.Point(2, 0)
        Me.lblStatusRead.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatusRead.Name = "lblStatusRead"
        Me.lblStatusRead.Size = New System.Drawing.Size(434, 40)
        Me.lblStatusRead.TabIndex = 38
        Me.lblStatusRead.Text = "Read Bytes"
        Me.lblStatusRead.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStatusWrite
        '
        Me.lblStatusWrite.AutoSize = True
        Me.lblStatusWrite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatusWrite.Location = New System.Drawing.Point(440, 0)
        Me.lblStatusWrite.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatusWrite.Name = "lblStatusWrite"
        Me.lblStatusWrite.Size = New System.Drawing.Size(434, 40)
        Me.lblStatusWrite.TabIndex = 39
        Me.lblStatusWrite.Text = "Write Bytes"
        Me.lblStatusWrite.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxConnectedState
        '
        Me.cbxConnectedState.AutoSize = True
        Me.cbxConnectedState.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbxConnectedState.Checked = True
        Me.cbxConnectedState.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxConnectedState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbxConnectedState.Location = New System.Drawing.Point(1389, 2)
        Me.cbxConnectedState.Margin = New System.Windows.Forms.Padding(2)
        Me.cbxConnectedState.Name = "cbxConnectedState"
        Me.cbxConnectedState.Size = New System.Drawing.Size(71, 36)
        Me.cbxConnectedState.TabIndex = 41
        Me.cbxConnectedState.UseVisualStyleBackColor = True
        Me.cbxConnectedState.Visible = False
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 4
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.tablelayoutpanelCOMPORT, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnRead, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnSaveCert, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.BtnWrite, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(2, 171)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(1462, 123)
        Me.TableLayoutPanel3.TabIndex = 38
        '
        'tablelayoutpanelCOMPORT
        '
        Me.tablelayoutpanelCOMPORT.ColumnCount = 1
        Me.tablelayoutpanelCOMPORT.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tablelayoutpanelCOMPORT.Controls.Add(Me.Label2, 0, 0)
        Me.tablelayoutpanelCOMPORT.Controls.Add(Me.ComboBoxDeviceName, 0, 1)
        Me.tablelayoutpanelCOMPORT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tablelayoutpanelCOMPORT.Location = New System.Drawing.Point(367, 2)
        Me.tablelayoutpanelCOMPORT.Margin = New System.Windows.Forms.Padding(2)
        Me.tablelayoutpanelCOMPORT.Name = "tablelayoutpanelCOMPORT"
        Me.tablelayoutpanelCOMPORT.RowCount = 2
        Me.tablelayoutpanelCOMPORT.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.tablelayoutpanelCOMPORT.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.tablelayoutpanelCOMPORT.Size = New System.Drawing.Size(361, 119)
        Me.tablelayoutpanelCOMPORT.TabIndex = 38
        '
        'FormTerminal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(1466, 848)
        Me.Controls.Add(Me.tablelayoutpanelMAIN)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.MaximizeBox = False
        Me.Name = "FormTerminal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Q52 Certificate Utility "
        CType(Me.ComPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tablelayoutpanelMAIN.ResumeLayout(False)
        Me.tablelayoutpanelMAIN.PerformLayout()
        Me.tablelayoutpanelStatus.ResumeLayout(False)
        Me.tablelayoutpanelStatus.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.tablelayoutpanelCOMPORT.ResumeLayout(False)
        Me.tablelayoutpanelCOMPORT.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ComboBoxDeviceName As System.Windows.Forms.ComboBox
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents BtnWrite As System.Windows.Forms.Button
    Friend WithEvents ComPort As Winsoft.ComPort.ComPort
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TimerRead1 As System.Windows.Forms.Timer
    Friend WithEvents TimerRead2 As System.Windows.Forms.Timer
    Friend WithEvents txtCom As System.Windows.Forms.TextBox
    Friend WithEvents TimerUpdate1 As System.Windows.Forms.Timer
    Friend WithEvents TimerUpdate2 As System.Windows.Forms.Timer
    Friend WithEvents TimerUpdate3 As System.Windows.Forms.Timer
    Friend WithEvents TimerUpdate4 As System.Windows.Forms.Timer
    Friend WithEvents TimerUpdate5 As System.Windows.Forms.Timer
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents btnSaveCert As System.Windows.Forms.Button

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tablelayoutpanelMAIN As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tablelayoutpanelCOMPORT As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tablelayoutpanelStatus As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblStatusCopyText As System.Windows.Forms.Label
    Friend WithEvents lblStatusRead As System.Windows.Forms.Label
    Friend WithEvents lblStatusWrite As System.Windows.Forms.Label
    Friend WithEvents cbxConnectedState As System.Windows.Forms.CheckBox

End Class
