''' <summary>
''' Asks for the description of a user event (frmTrend.btnEvent); DialogResult Cancel means the
''' event is not stored.
''' </summary>
Public Class frmEnterEv
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtEvent As New TextBox

    Public Sub New()
        Dim lblEvent As New Label
        Dim btnOK As New Button
        Dim btnCancel As New Button
        Me.Text = "Add Event"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(340, 135)
        lblEvent.Text = "Event description:"
        lblEvent.SetBounds(10, 10, 320, 18)
        txtEvent.Multiline = True
        txtEvent.SetBounds(10, 30, 320, 60)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.SetBounds(174, 102, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.SetBounds(255, 102, 75, 23)
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblEvent, txtEvent, btnOK, btnCancel})
    End Sub

    Public Property EventDescription() As String
        Get
            Return txtEvent.Text
        End Get
        Set(ByVal value As String)
            txtEvent.Text = value
        End Set
    End Property
End Class
