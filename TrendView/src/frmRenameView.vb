''' <summary>
''' Asks for the name a new view is saved under when it closes (frmTrend, 005's frmSynoptic and
''' 007's frmProgram). OK gives the entered name; Cancel or closing keeps the name the caller set.
''' </summary>
Public Class frmRenameView
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtName As New TextBox
    Private msViewname As String = ""

    Public Sub New()
        Dim lblName As New Label
        Dim btnOK As New Button
        Dim btnCancel As New Button
        Me.Text = My.Resources.LangStrings.strReName
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(300, 95)
        lblName.Text = My.Resources.LangStrings.strNewName
        lblName.SetBounds(10, 10, 280, 18)
        txtName.SetBounds(10, 30, 280, 20)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.SetBounds(134, 62, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.SetBounds(215, 62, 75, 23)
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblName, txtName, btnOK, btnCancel})
    End Sub

    Public Property Viewname() As String
        Get
            If Me.DialogResult = DialogResult.OK Then Return txtName.Text.Trim
            Return msViewname
        End Get
        Set(ByVal value As String)
            msViewname = value
            txtName.Text = value
        End Set
    End Property
End Class
