Partial Class Dialog1

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Untyped, so any value is converted to text on assignment. The label auto-sizes but the fixed
    ''' 280 by 72 dialog may clip long messages.
    ''' </summary>
    Public Property Message()
        ' Message is a user-defined property.
        ' This allows other routines to configure Message according 
        ' to the specific type of message box needed. 
        Get
            Return Label1.Text
        End Get
        Set(ByVal Value)
            Label1.Text = Value
        End Set
    End Property


End Class
