Partial Class Main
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
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txt_archive As System.Windows.Forms.TextBox
    Friend WithEvents txt_cgibin As System.Windows.Forms.TextBox
    Friend WithEvents txt_perlpath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_sourceroot As System.Windows.Forms.TextBox
    Friend WithEvents txt_raw As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_reportroot As System.Windows.Forms.TextBox
    Friend WithEvents cmd_process As System.Windows.Forms.Button
    Friend WithEvents list_work As System.Windows.Forms.ListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt_sourceroot = New System.Windows.Forms.TextBox
        Me.txt_raw = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txt_reportroot = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmd_process = New System.Windows.Forms.Button
        Me.list_work = New System.Windows.Forms.ListBox
        Me.txt_cgibin = New System.Windows.Forms.TextBox
        Me.txt_perlpath = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txt_archive = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source Root:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_sourceroot
        '
        Me.txt_sourceroot.Location = New System.Drawing.Point(96, 8)
        Me.txt_sourceroot.Name = "txt_sourceroot"
        Me.txt_sourceroot.Size = New System.Drawing.Size(368, 20)
        Me.txt_sourceroot.TabIndex = 1
        Me.txt_sourceroot.Text = ""
        '
        'txt_raw
        '
        Me.txt_raw.Location = New System.Drawing.Point(96, 32)
        Me.txt_raw.Name = "txt_raw"
        Me.txt_raw.Size = New System.Drawing.Size(368, 20)
        Me.txt_raw.TabIndex = 2
        Me.txt_raw.Text = ""
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 24)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Raw Output:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_reportroot
        '
        Me.txt_reportroot.Location = New System.Drawing.Point(96, 56)
        Me.txt_reportroot.Name = "txt_reportroot"
        Me.txt_reportroot.Size = New System.Drawing.Size(368, 20)
        Me.txt_reportroot.TabIndex = 4
        Me.txt_reportroot.Text = ""
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 24)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Report Root:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmd_process
        '
        Me.cmd_process.Location = New System.Drawing.Point(472, 8)
        Me.cmd_process.Name = "cmd_process"
        Me.cmd_process.Size = New System.Drawing.Size(72, 144)
        Me.cmd_process.TabIndex = 6
        Me.cmd_process.Text = "Process"
        '
        'list_work
        '
        Me.list_work.HorizontalScrollbar = True
        Me.list_work.Location = New System.Drawing.Point(8, 160)
        Me.list_work.Name = "list_work"
        Me.list_work.ScrollAlwaysVisible = True
        Me.list_work.Size = New System.Drawing.Size(536, 251)
        Me.list_work.TabIndex = 7
        '
        'txt_cgibin
        '
        Me.txt_cgibin.Location = New System.Drawing.Point(96, 80)
        Me.txt_cgibin.Name = "txt_cgibin"
        Me.txt_cgibin.Size = New System.Drawing.Size(368, 20)
        Me.txt_cgibin.TabIndex = 9
        Me.txt_cgibin.Text = ""
        '
        'txt_perlpath
        '
        Me.txt_perlpath.Location = New System.Drawing.Point(96, 104)
        Me.txt_perlpath.Name = "txt_perlpath"
        Me.txt_perlpath.Size = New System.Drawing.Size(368, 20)
        Me.txt_perlpath.TabIndex = 10
        Me.txt_perlpath.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 24)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "CGI-BIN:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 104)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 24)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "PERL Path:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_archive
        '
        Me.txt_archive.Location = New System.Drawing.Point(96, 128)
        Me.txt_archive.Name = "txt_archive"
        Me.txt_archive.Size = New System.Drawing.Size(368, 20)
        Me.txt_archive.TabIndex = 13
        Me.txt_archive.Text = ""
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 128)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 24)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Archive"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(552, 437)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.txt_archive, Me.Label5, Me.Label4, Me.txt_perlpath, Me.txt_cgibin, Me.list_work, Me.cmd_process, Me.Label3, Me.txt_reportroot, Me.Label2, Me.txt_raw, Me.txt_sourceroot, Me.Label1})
        Me.Name = "Main"
        Me.Text = "LogProcess"
        Me.ResumeLayout(False)

    End Sub

End Class
