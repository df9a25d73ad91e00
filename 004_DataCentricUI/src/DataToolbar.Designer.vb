Partial Class DataToolbar
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents btnFirstRecord As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnForward As System.Windows.Forms.Button
    Friend WithEvents btnLastRecord As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnUndo As System.Windows.Forms.Button
    Friend WithEvents lblTop As System.Windows.Forms.Label
    Friend WithEvents lblRecordNumber As System.Windows.Forms.Label
    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnFirstRecord = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnForward = New System.Windows.Forms.Button
        Me.btnLastRecord = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnUndo = New System.Windows.Forms.Button
        Me.lblTop = New System.Windows.Forms.Label
        Me.lblRecordNumber = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnFirstRecord
        '
        Me.btnFirstRecord.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFirstRecord.Location = New System.Drawing.Point(0, 0)
        Me.btnFirstRecord.Name = "btnFirstRecord"
        Me.btnFirstRecord.Size = New System.Drawing.Size(32, 32)
        Me.btnFirstRecord.TabIndex = 0
        Me.btnFirstRecord.Text = "<<"
        '
        'btnBack
        '
        Me.btnBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack.Location = New System.Drawing.Point(32, 0)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(32, 32)
        Me.btnBack.TabIndex = 1
        Me.btnBack.Text = "<"
        '
        'btnForward
        '
        Me.btnForward.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnForward.Location = New System.Drawing.Point(64, 0)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(32, 32)
        Me.btnForward.TabIndex = 2
        Me.btnForward.Text = ">"
        '
        'btnLastRecord
        '
        Me.btnLastRecord.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLastRecord.Location = New System.Drawing.Point(96, 0)
        Me.btnLastRecord.Name = "btnLastRecord"
        Me.btnLastRecord.Size = New System.Drawing.Size(32, 32)
        Me.btnLastRecord.TabIndex = 3
        Me.btnLastRecord.Text = ">>"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(232, 0)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(48, 32)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Save"
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(280, 0)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(48, 32)
        Me.btnNew.TabIndex = 5
        Me.btnNew.Text = "New"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(328, 0)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(56, 32)
        Me.btnDelete.TabIndex = 6
        Me.btnDelete.Text = "Delete"
        '
        'btnUndo
        '
        Me.btnUndo.Location = New System.Drawing.Point(384, 0)
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Size = New System.Drawing.Size(48, 32)
        Me.btnUndo.TabIndex = 7
        Me.btnUndo.Text = "Undo"
        '
        'lblTop
        '
        Me.lblTop.Location = New System.Drawing.Point(136, 0)
        Me.lblTop.Name = "lblTop"
        Me.lblTop.Size = New System.Drawing.Size(56, 16)
        Me.lblTop.TabIndex = 9
        Me.lblTop.Text = "Record"
        '
        'lblRecordNumber
        '
        Me.lblRecordNumber.Location = New System.Drawing.Point(136, 16)
        Me.lblRecordNumber.Name = "lblRecordNumber"
        Me.lblRecordNumber.Size = New System.Drawing.Size(88, 16)
        Me.lblRecordNumber.TabIndex = 10
        '
        'DataToolbar
        '
        Me.Controls.Add(Me.lblRecordNumber)
        Me.Controls.Add(Me.lblTop)
        Me.Controls.Add(Me.btnUndo)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnLastRecord)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnFirstRecord)
        Me.Name = "DataToolbar"
        Me.Size = New System.Drawing.Size(432, 32)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
