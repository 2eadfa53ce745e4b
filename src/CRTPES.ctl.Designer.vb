<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CRTPES
    Inherits VBLibrary.VB6UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        ObjectIsInitializing = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ObjectIsInitializing = False
    End Sub

    '''<summary> 
    '''Required method for Designer support - do not modify 
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (Me.components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbTpPessoa = New VBLibrary.VB6ComboBox()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbTpPessoa
        '
        Me.cbTpPessoa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTpPessoa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbTpPessoa.Location = New System.Drawing.Point(0, 0)
        Me.cbTpPessoa.Name = "cbTpPessoa"
        Me.cbTpPessoa.Size = New System.Drawing.Size(365, 21)
        Me.cbTpPessoa.Style = VBLibrary.VBRUN.ComboBoxConstants.vbComboDropdownList
        Me.cbTpPessoa.TabIndex = 0
        '
        'CRTPES
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.cbTpPessoa)
        Me.MinimumSize = New System.Drawing.Size(150, 23)
        Me.Name = "CRTPES"
        Me.Size = New System.Drawing.Size(369, 23)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Private WithEvents cbTpPessoa As VBLibrary.VB6ComboBox

End Class
