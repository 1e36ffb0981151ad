' Keeps ProgControl elements keyed by RecordID, places each on one host form and re-raises their
' mouse and key events as collection-level events. AddNewElement is the only way in: it sets the
' control's Host, wires every handler, stores the control and adds it to the form. Listeners
' therefore subscribe once to this object rather than to each control. ClearItems and Dispose
' dispose the stored controls as well as emptying the dictionary.
Imports System.ComponentModel

Public Class clsPBlkCollection
    Implements IDisposable


#Region "Private variables"

    ''' <summary>
    ''' Keyed by ProgControl.RecordID, so each RecordID can be held only once.
    ''' </summary>
    Private moProgElements As New Dictionary(Of Integer, ProgControl)
    Private disposedValue As Boolean = False 'To detect redundant calls IDisposable
    ''' <summary>
    ''' Set once in the constructor; it receives every added control and is assigned to each
    ''' control's Host.
    ''' </summary>
    Private ReadOnly HostForm As Form

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates ProgElement with desired Form as host
    ''' </summary>
    ''' <param name="host"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal host As Form)
        HostForm = host
    End Sub

#End Region

    Public Sub AddNewElement(ByVal ctrl As ProgControl)
        '
        If ctrl Is Nothing Then Exit Sub
        ' If RecordID is already present, Dictionary.Add throws after Host and the handlers are
        ' already set, and the control is not placed on the form.
        ctrl.Host = HostForm
        '
        AddHandler ctrl.MouseUp, AddressOf MouseUpHandler
        AddHandler ctrl.MouseDown, AddressOf MouseDownHandler
        AddHandler ctrl.MouseMove, AddressOf MouseMoveHandler
        AddHandler ctrl.DoubleClick, AddressOf DoubleClickHandler
        AddHandler ctrl.KeyDown, AddressOf KeyDownHandler
        AddHandler ctrl.KeyUp, AddressOf KeyUpHandler
        ' Child mouse-up and mouse-down use the control's own handlers, so listeners receive both
        ' as a single Control_MouseUp or Control_MouseDown event.
        AddHandler ctrl.ChildMouseUp, AddressOf MouseUpHandler
        AddHandler ctrl.ChildMouseDown, AddressOf MouseDownHandler
        AddHandler ctrl.MouseEnter, AddressOf MouseEnterHandler
        AddHandler ctrl.MouseLeave, AddressOf MouseLeaveHandler
        moProgElements.Add(ctrl.RecordID, ctrl)
        HostForm.Controls.Add(ctrl)
    End Sub

    ''' <summary>
    ''' Looks up by RecordID, not by position; an absent key yields Nothing instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ProgControl
        Get
            If moProgElements.ContainsKey(Index) Then
                Return moProgElements.Item(Index)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Live view of the stored controls that reflects later adds and removals; the dictionary must
    ''' not change while it is being enumerated.
    ''' </summary>
    Public ReadOnly Property Items() As Dictionary(Of Integer, ProgControl).ValueCollection
        Get
            Return moProgElements.Values
        End Get
    End Property

    Public ReadOnly Property KeyCollection() As Dictionary(Of Integer, ProgControl).KeyCollection
        Get
            Return moProgElements.Keys
        End Get

    End Property

    ''' <summary>
    ''' Only drops the dictionary entry: the control stays on the host form, keeps its handlers and
    ''' is not disposed. A missing key does nothing.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        Try
            moProgElements.Remove(Index)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disposes every stored control and then empties the dictionary; Clear comes after the loop
    ''' because Values cannot change during enumeration.
    ''' </summary>
    Public Sub ClearItems()
        Dim oItem As ProgControl

        For Each oItem In moProgElements.Values
            oItem.Dispose()
        Next
        moProgElements.Clear()

    End Sub

    Public Event Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ''' <summary>
    ''' Each handler re-raises its event with the original sender and arguments.
    ''' </summary>
    Public Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent Control_MouseUp(sender, e)
    End Sub

    Public Event Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Sub MouseDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent Control_MouseDown(sender, e)
    End Sub

    Public Event Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Sub MouseMoveHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent Control_MouseMove(sender, e)
    End Sub

    Public Event Control_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Sub MouseEnterHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Control_MouseEnter(sender, e)
    End Sub

    Public Event Control_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Sub MouseLeaveHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Control_MouseLeave(sender, e)
    End Sub

    Public Event Control_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Sub DoubleClickHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Control_DoubleClick(sender, e)
    End Sub

    Public Event Control_KeyDown(ByVal sender As ProgControl, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Sub KeyDownHandler(ByVal sender As ProgControl, ByVal e As System.Windows.Forms.KeyEventArgs)
        RaiseEvent Control_KeyDown(sender, e)
    End Sub

    Public Event Control_KeyUp(ByVal sender As ProgControl, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Sub KeyUpHandler(ByVal sender As ProgControl, ByVal e As System.Windows.Forms.KeyEventArgs)
        RaiseEvent Control_KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' The disposing flag is not consulted. The first call disposes all stored controls and clears
    ''' the dictionary, and disposedValue makes later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Dim oLoopVar As ProgControl

            For Each oLoopVar In moProgElements.Values
                oLoopVar.Dispose()
            Next
            moProgElements.Clear()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
