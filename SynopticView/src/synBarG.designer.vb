<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class synBarG
    Inherits SynopticView.SynElement

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not use the code editor to modify it.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'synBarG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.BackColor = System.Drawing.Color.Moccasin
        Me.DoubleBuffered = True
        Me.MinimumSize = New System.Drawing.Size(60, 80)
        Me.Name = "synBarG"
        Me.ResumeLayout(False)

    End Sub

End Class
