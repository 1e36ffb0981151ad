''' <summary>
''' Base for all overview elements; a derived tag sets moPicture and calls MakeBkgndTransparent
''' to let clicks on its background fall through to the editor.
''' </summary>
Public Class SynElement

    ' a set of sizers that can be used to re-size the element
    Protected WithEvents moSizers As clsSizerControl

    ' delegates to resize sizer...
    Public Delegate Sub DragSizerEventHandler(ByVal sender As SynElement, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    Public Delegate Sub DragSizerEndEventHandler(ByVal sender As SynElement)
    Public Event DragSizer As DragSizerEventHandler
    Public Event DragSizerEnd As DragSizerEndEventHandler


    ' protected properties - accessed via the same named public properties
    Protected msLpName As String
    Protected mfPV As Single
    Protected mfSP As Single
    Protected mfOU As Single
    Protected msLabel As String
    Protected msMode As String
    Protected msUnits As String
    Protected msParam As String = "PV"          ' the parameter to be displayed by the element
    Protected msFormat As String = "0.0"        ' format of text fields
    Protected mfDispHigh As Single = 100        ' display range
    Protected mfDispLow As Single = 0           ' display range
    Protected miColor As System.Drawing.Color = System.Drawing.Color.Black
    Protected msCtrlName As String = "base"
    Protected mbSelected As Boolean = CBool("False")
    Protected mbSizersOn As Boolean = False
    Protected miRecordID As Integer = -1
    Protected miLoopID As Integer = -1

    ' private data...
    Protected moHost As frmSynoptic = Nothing  ' to remember the host window for moving to front/back...
    Protected moPicture As System.Windows.Forms.PictureBox = Nothing    ' assumes the main control consists of a picture box...

    ' the following handle the transparent (to background) status of the tag...

    Protected moBkClr As System.Drawing.Color = Nothing
    Protected mbTransparent As Boolean = False
    Protected mbMouseCapture As Boolean = False

    ' the following define temporary line posns for move/resize feeedback within the tag...

    Protected L1Start As System.Drawing.Point   ' old line 1 start
    Protected L1Stop As System.Drawing.Point    ' old line 1 stop
    Protected L2Start As System.Drawing.Point   ' new line 2 start
    Protected L2Stop As System.Drawing.Point    ' new line 2 stop


    'Public Properties
    Public Property Host() As Form
        Get
            Return moHost
        End Get
        Set(ByVal Value As Form)
            moHost = Value

            ' Each assignment builds a new sizer set for that host; until Host is set the
            ' sizer methods below do nothing.
            moSizers = New clsSizerControl(moHost)

        End Set
    End Property

    ' read only property that determines if a custom property dialog is available
    Public Overridable ReadOnly Property CustomPropertyDialog() As Boolean
        Get
            CustomPropertyDialog = False    ' base returns false - default to no
        End Get
    End Property

    Public ReadOnly Property Sizers() As clsSizerControl
        Get
            Sizers = moSizers
        End Get
    End Property

    ' selected property...
    Public Property Selected() As Boolean
        Get
            Selected = mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ' sizers on property...
    Public ReadOnly Property SizersOn() As Boolean
        Get
            SizersOn = mbSizersOn
        End Get
    End Property


    'Public ParameterizedProperties
    Public ReadOnly Overridable Property CtrlName() As String
        Get
            CtrlName = msCtrlName
        End Get
    End Property
    'Loop Name Property
    Public Overridable Property LpName() As String
        Get
            LpName = msLpName
        End Get
        Set(ByVal Value As String)
            msLpName = Value
        End Set
    End Property
    'Parameter Property
    Public Overridable Property Param() As String
        Get
            Param = msParam
        End Get
        Set(ByVal Value As String)
            msParam = Value
        End Set
    End Property
    'Format Property
    Public Overridable Property DispFormat() As String
        Get
            DispFormat = msFormat
        End Get
        Set(ByVal Value As String)
            msFormat = Value
        End Set
    End Property
    'High Value Property
    Public Overridable Property DispHigh() As Single
        Get
            DispHigh = mfDispHigh
        End Get
        Set(ByVal Value As Single)
            mfDispHigh = Value
        End Set
    End Property
    'Low Value Property
    Public Overridable Property DispLow() As Single
        Get
            DispLow = mfDispLow
        End Get
        Set(ByVal Value As Single)
            mfDispLow = Value
        End Set
    End Property
    'Text Color Property
    Public Overridable Property Color() As System.Drawing.Color
        Get
            Color = miColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            miColor = Value
        End Set
    End Property
    'Label Property
    Public Overridable Property Label() As String
        Get
            Label = msLabel
        End Get
        Set(ByVal Value As String)
            msLabel = Value
        End Set
    End Property
    'Mode Property
    Public Overridable Property CtrlMode() As String
        Get
            CtrlMode = msMode
        End Get
        Set(ByVal Value As String)
            msMode = Value
        End Set
    End Property
    'PV Property
    Public Overridable Property PV() As Single
        Get
            PV = mfPV
        End Get
        Set(ByVal Value As Single)
            mfPV = Value
        End Set
    End Property
    'SP Property
    Public Overridable Property SP() As Single
        Get
            SP = mfSP
        End Get
        Set(ByVal Value As Single)
            mfSP = Value
        End Set
    End Property
    'OU Property
    Public Overridable Property OU() As Single
        Get
            OU = mfOU
        End Get
        Set(ByVal Value As Single)
            mfOU = Value
        End Set
    End Property
    ' Units property
    Public Overridable Property Units() As String
        Get
            Units = msUnits
        End Get
        Set(ByVal Value As String)
            msUnits = Value
        End Set
    End Property
    ' mode property
    Public Overridable Property Mode() As String
        Get
            Mode = msMode
        End Get
        Set(ByVal Value As String)
            msMode = Value
        End Set
    End Property
    ' record ID property
    Public Overridable Property RecordID() As Integer
        Get
            RecordID = miRecordID
        End Get
        Set(ByVal Value As Integer)
            miRecordID = Value
        End Set
    End Property
    ' loop ID property
    Public Overridable Property LoopID() As Integer
        Get
            LoopID = miLoopID
        End Get
        Set(ByVal Value As Integer)
            miLoopID = Value
        End Set
    End Property


    ' need to make mouse events pass from this child control to their parent... (editor)
    ' or this is too slow (interferes with live update...)

    ' the following chec if the bk color is transparent on the mouse down, move and up events, and pass to the parent form(editor) as needed

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)      ' check if the control is transparent...
        ' Pass-through only applies after MakeBkgndTransparent has run on a picture; otherwise
        ' every press is handled here.
        If (mbTransparent And Not (moPicture Is Nothing)) Then
            Dim oBitmap As Bitmap
            Dim X, Y, Width, Height As Integer
            Dim oClr As System.Drawing.Color
            oBitmap = New Bitmap(moPicture.Image)  ' get the bitmap from the picture box
            ' check if bk color selected...
            Width = moPicture.Width
            Height = moPicture.Height
            ' Presses outside the picture area, such as the text strip below it, skip the
            ' pixel test and are handled normally.
            If (e.X < Width And e.Y < Height) Then    ' if in range...
                ' Maps the displayed position to the stretched bitmap; "\" truncates to a whole
                ' pixel, e.g. x 40 in an 87 px box over a 174 px bitmap reads pixel 80.
                X = (e.X * oBitmap.Width) \ Width
                Y = (e.Y * oBitmap.Height) \ Height
                oClr = oBitmap.GetPixel(X, Y)               ' get the pixel color
                oBitmap.Dispose()
                ' moBkClr was read back from the converted bitmap, so both colours come from
                ' GetPixel and compare alike.
                If (oClr.Equals(moBkClr)) Then              ' if it is transparent, pass the event to the parent...
                    ' Adds Left and Top to turn element coordinates into the host's client
                    ' coordinates, and reports a click count of 1.
                    Dim oArgs As New MouseEventArgs(e.Button, 1, e.X + Me.Left, e.Y + Me.Top, e.Delta)
                    moHost.MouseDownHandler(oArgs)
                    ' From here until the button is released, moves and the release also go to
                    ' the host.
                    mbMouseCapture = True                   ' flags that we have captured the mouse...
                    Return
                End If
            Else
                oBitmap.Dispose()
            End If
        End If
        MyBase.OnMouseDown(e)                               ' otherwise, do the normal stuff...
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)      ' check if the control is transparent...
        ' Moves are forwarded only while a background press is in progress.
        If (mbTransparent And mbMouseCapture) Then
            Dim oArgs As New MouseEventArgs(e.Button, 1, e.X + Me.Left, e.Y + Me.Top, e.Delta)
            moHost.MouseMoveHandler(oArgs)
            Return
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)       ' check if the control is transparent...
        If (mbTransparent And mbMouseCapture) Then
            ' Cleared before forwarding so that each captured press sends exactly one release
            ' to the host.
            mbMouseCapture = False
            Dim oArgs As New MouseEventArgs(e.Button, 1, e.X + Me.Left, e.Y + Me.Top, e.Delta)
            moHost.MouseUpHandler(oArgs)
        Else
            ' Also cleared here so a stale flag cannot redirect a later move.
            mbMouseCapture = False
            MyBase.OnMouseUp(e)
        End If
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        MyBase.OnDoubleClick(e) ' just pass on for now - could switch to a property dialog if element has one
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' X = -1 marks a guide line as unset; OnPaint tests X to decide whether a line exists.
        L1Start.X = -1
        L1Start.Y = 0
        L1Stop.X = -1
        L1Stop.Y = 0
        L2Start.X = -1
        L2Start.Y = 0
        L2Stop.X = -1
        L2Stop.Y = 0

    End Sub

    ' public methods
    Public Sub ShowSizers()
        ' Does nothing before Host is set, and SizersOn then stays False.
        If Not (moSizers Is Nothing) Then
            mbSizersOn = True
            moSizers.ShowSizers(Me)  ' set a Synelement as the control own by the sizer
        End If
    End Sub

    Public Sub HideSizers()
        If (Not (moSizers Is Nothing)) Then
            mbSizersOn = False
            moSizers.HideSizers()
        End If
    End Sub

    Public Sub MoveToFront()
        If Not (moSizers Is Nothing) Then
            moSizers.SizersToFront()
        End If

        Me.BringToFront()
    End Sub

    Public Sub MoveToBack()
        If Not (moSizers Is Nothing) Then
            moSizers.SizersToBack()
        End If

        Me.SendToBack()
    End Sub

    Public Overridable Sub UpdateElement()
        ' default - does nothing - overriden in inherited class
    End Sub

    Public Overridable Sub DoCustomPropertyDialog()
        ' default - does nothing - overriden in inherited class
    End Sub

    ''' <summary>
    ''' Re-raised with this element as sender so a handler can tell which element is being
    ''' resized.
    ''' </summary>
    Private Sub moSizers_DragSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles moSizers.DragSizer
        RaiseEvent DragSizer(Me, Index, X, Y)
    End Sub

    Private Sub moSizers_ReleaseSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles moSizers.ReleaseSizer
        RaiseEvent DragSizerEnd(Me)
    End Sub

    ' the following make the background of the control transparent...
    Protected Sub MakeBkgndTransparent()
        ' Takes the top-left pixel as the background colour; every pixel of that colour
        ' becomes transparent, including any inside the drawing. Without a picture it returns
        ' and pass-through stays off.
        Dim oBitmap As Bitmap
        If moPicture Is Nothing Then Return
        oBitmap = New Bitmap(moPicture.Image)
        moBkClr = oBitmap.GetPixel(0, 0)    ' get the bk color from the bitmap
        oBitmap.MakeTransparent(moBkClr)    ' make the bk color transparent
        moPicture.Image = oBitmap           ' set the picture image to the new version (transparent)
        ' Read again because the pixel now carries the transparent value, which is what
        ' OnMouseDown will see.
        moBkClr = oBitmap.GetPixel(0, 0)    ' get the new background color
        mbTransparent = True
    End Sub

    ' public methods related to line drawing - currently controlled pixel position drawing - checks if old lines are to be removed or replaced
    Public Sub SetLinePos(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        ' Repaints only when the requested line differs from the pending one, so repeated
        ' calls with the same position cost nothing.
        If (L2Start.X <> X1 Or L2Start.Y <> Y1 Or L2Stop.X <> X2 Or L2Stop.Y <> Y2) Then
            L2Start.X = X1
            L2Start.Y = Y1
            L2Stop.X = X2
            L2Stop.Y = Y2
            ' if deleting lines - remove old last line
            If (X1 < 0 And X2 < 0) Then
                L1Start.X = -1
                L1Stop.X = -1
            End If
            Refresh()
        End If
    End Sub

    Public Sub RemoveLines()
        ' Refreshes only if some line is still set.
        If (L2Start.X <> -1 Or L2Stop.X <> -1 Or L1Start.X <> -1 Or L1Stop.X <> -1) Then
            L2Start.X = -1
            L2Stop.X = -1
            L1Start.X = -1
            L1Stop.X = -1
            Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Two slots: L2 is the line waiting to be drawn and L1 is the last one drawn. A paint
    ''' erases L1 with the host's back colour, draws L2 in gray, then moves L2 into L1. With no
    ''' pending line, L1 is redrawn so other repaints keep the guide visible.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' if in set line mode - draw lines here (needed the get damage right)
        If (Not (moHost Is Nothing)) Then
            Dim oEraserPen, oDrawPen As Pen
            Dim oGraphics As Graphics
            oEraserPen = New Pen(moHost.BackColor)
            oDrawPen = New Pen(System.Drawing.Color.Gray)
            oGraphics = e.Graphics
            If (L2Start.X >= 0 And L2Stop.X >= 0) Then
                ' if second set of lines is valid... 
                If (L1Start.X >= 0 And L1Stop.X >= 0) Then  ' if old lines are valid, erase them
                    oGraphics.DrawLine(oEraserPen, L1Start, L1Stop)
                End If
                ' A pending line with a negative Y still erases the old line, but no new line
                ' is drawn.
                If (L2Start.Y >= 0 And L2Stop.Y >= 0) Then  ' draw new lines
                    oGraphics.DrawLine(oDrawPen, L2Start, L2Stop)
                End If
                ' set L2 to L1
                L1Start.X = L2Start.X
                L1Start.Y = L2Start.Y
                L2Start.X = -1
                L1Stop.X = L2Stop.X
                L1Stop.Y = L2Stop.Y
                L2Stop.X = -1
            ElseIf (L1Start.X >= 0 And L1Stop.X >= 0) Then
                oGraphics.DrawLine(oDrawPen, L1Start, L1Stop)
            End If
            oEraserPen.Dispose()
            oDrawPen.Dispose()
        End If
        ' Called after the guide lines, so any Paint handler draws over them.
        MyBase.OnPaint(e)
    End Sub

End Class
