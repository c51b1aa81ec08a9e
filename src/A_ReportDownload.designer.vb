<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class A_ReportDownload
    Inherits System.Windows.Forms.Form

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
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

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pgrFile = New System.Windows.Forms.ProgressBar()
        Me.pgrTotal = New System.Windows.Forms.ProgressBar()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.labSingle = New System.Windows.Forms.Label()
        Me.labTOTAL = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'pgrFile
        '
        Me.pgrFile.Location = New System.Drawing.Point(7, 56)
        Me.pgrFile.Name = "pgrFile"
        Me.pgrFile.Size = New System.Drawing.Size(515, 23)
        Me.pgrFile.TabIndex = 81
        '
        'pgrTotal
        '
        Me.pgrTotal.Location = New System.Drawing.Point(7, 28)
        Me.pgrTotal.Name = "pgrTotal"
        Me.pgrTotal.Size = New System.Drawing.Size(515, 23)
        Me.pgrTotal.TabIndex = 80
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(7, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(515, 23)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Auto close when checking compleated"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labSingle
        '
        Me.labSingle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.labSingle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labSingle.Location = New System.Drawing.Point(7, 83)
        Me.labSingle.Name = "labSingle"
        Me.labSingle.Size = New System.Drawing.Size(515, 23)
        Me.labSingle.TabIndex = 78
        Me.labSingle.Text = "Download file"
        Me.labSingle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labTOTAL
        '
        Me.labTOTAL.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.labTOTAL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labTOTAL.Location = New System.Drawing.Point(7, 4)
        Me.labTOTAL.Name = "labTOTAL"
        Me.labTOTAL.Size = New System.Drawing.Size(515, 21)
        Me.labTOTAL.TabIndex = 77
        Me.labTOTAL.Text = "Download Status"
        Me.labTOTAL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        '
        'A_ReportDownload
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(529, 136)
        Me.Controls.Add(Me.pgrFile)
        Me.Controls.Add(Me.pgrTotal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.labSingle)
        Me.Controls.Add(Me.labTOTAL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "A_ReportDownload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "프로그램에서 사용 할  파일들의 버전을 확인하고 필요시 다운로드합니다. (ver.2)"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pgrFile As ProgressBar
    Friend WithEvents pgrTotal As ProgressBar
    Friend WithEvents Label2 As Label
    Friend WithEvents labSingle As Label
    Friend WithEvents labTOTAL As Label
    Friend WithEvents Timer1 As Timer
End Class
