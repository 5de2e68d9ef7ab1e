' SharedState is one for the whole program, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' frmWeapons driven as a user drives it, through its own Load, key, mouse and Paint handlers.
''' </summary>
Friend Class TestForm
    Inherits frmWeapons

    ''' <summary>
    ''' The shared state is set before OnLoad because Load shifts the objects in
    ''' SharedState.Objects. The form is never shown, so Load has to be raised by hand.
    ''' </summary>
    Sub New(ByVal LayerMask As Integer, ByVal ParamArray Objects() As MapObject)
        SharedState.LayerMask = LayerMask
        SharedState.Objects = New List(Of MapObject)(Objects)
        OnLoad(EventArgs.Empty)
    End Sub

    Sub Key(ByVal ParamArray Codes() As Keys)
        For Each Code As Keys In Codes
            OnKeyDown(New KeyEventArgs(Code))
        Next
    End Sub

    ''' <summary>
    ''' Press, one move, the Paint that the move's Refresh brings, release.
    ''' </summary>
    Sub Drag(ByVal Button As MouseButtons, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        ' Events go straight to the form's handlers in client pixels. A LeftClick is a drag of
        ' zero length.
        OnMouseDown(New MouseEventArgs(Button, 1, X1, Y1, 0))
        OnMouseMove(New MouseEventArgs(Button, 0, X2, Y2, 0))
        Snapshot()
        OnMouseUp(New MouseEventArgs(Button, 1, X2, Y2, 0))
    End Sub

    Sub LeftClick(ByVal X As Integer, ByVal Y As Integer)
        Drag(MouseButtons.Left, X, Y, X, Y)
    End Sub

    ''' <summary>
    ''' Paint goes into a bitmap of the client size, so tests can read back the colour of any pixel
    ''' it drew.
    ''' </summary>
    Function Snapshot() As Bitmap
        Snapshot = New Bitmap(ClientSize.Width, ClientSize.Height)
        Using G As Graphics = Graphics.FromImage(Snapshot)
            OnPaint(New PaintEventArgs(G, ClientRectangle))
        End Using
    End Function
End Class

Public Class frmWeaponsTests
    ''' <summary>
    ''' These are the colours of a selected and an unselected guide. None is what Guides returns for
    ''' a column without a guide.
    ''' </summary>
    Private ReadOnly Selected As Integer = Color.GreenYellow.ToArgb()
    Private ReadOnly Other As Integer = Color.Green.ToArgb()
    Private Const None As Integer = 0

    ''' <summary>
    ''' A blue 20x10 object; type 0, so Load shifts it by +16,+16.
    ''' </summary>
    Private Function Obj(ByVal Name As String, ByVal Layer As Integer, ByVal X As Integer, ByVal Y As Integer, Optional ByVal DR As Integer = 0) As MapObject
        Obj = New MapObject With {.Weapon_Name = Name, .Weapon_Layer = Layer, .Weapon_X = X, .Weapon_Y = Y, .Weapon_DR_X = DR, .Weapon_DR_Y = DR,
                                  .Weapon_MapIMG_Width = 20, .Weapon_MapIMG_Height = 10, .Weapon_Image = New Bitmap(20, 10)}
        Using G As Graphics = Graphics.FromImage(Obj.Weapon_Image)
            G.Clear(Color.Blue)
        End Using
    End Function

    Private Function Xs() As Integer()
        Return SharedState.Objects.Select(Function(MapObj) MapObj.Weapon_X).ToArray()
    End Function

    ''' <summary>
    ''' Colour of the vertical guide at each column (0 for none), read over four rows so that a
    ''' gap of the dashed line can't hide it.
    ''' </summary>
    Private Function Guides(ByVal Form As TestForm, ByVal ParamArray Columns() As Integer) As Integer()
        Dim Picture As Bitmap = Form.Snapshot()
        ' For each column, the first of rows 200 to 203 whose colour differs from BackColor, or
        ' None if all four match it.
        Return Columns.Select(Function(X) Enumerable.Range(200, 4).Select(Function(Y) Picture.GetPixel(X, Y).ToArgb()).
                                  Where(Function(Pixel) Pixel <> Form.BackColor.ToArgb()).DefaultIfEmpty(None).First()).ToArray()
    End Function

    <Fact>
    Sub Paint_DrawsVisibleLayersAtTheirOrigin_AndFillsTheSelection()
        ' Load moves Shown to 116,116, and it is drawn DR (4) up and left of that, so 112,112 is
        ' blue and 111,111 is background. Hidden, on layer 2, is left out by mask 1.
        Dim Form As New TestForm(1, Obj("Shown", 1, 100, 100, 4), Obj("Hidden", 2, 200, 100))
        Dim Picture As Bitmap = Form.Snapshot()
        Assert.Equal(Color.Blue.ToArgb(), Picture.GetPixel(112, 112).ToArgb())
        Assert.Equal(Form.BackColor.ToArgb(), Picture.GetPixel(111, 111).ToArgb())
        Assert.Equal(Form.BackColor.ToArgb(), Picture.GetPixel(216, 116).ToArgb())
        Form.LeftClick(115, 115)
        Assert.True(Form.Snapshot().GetPixel(112, 112).R > 0)
    End Sub

    <Fact>
    Sub LayerKeys_ShowOneLayerOrAll_AndClearTheSelection()
        Dim Form As New TestForm(3, Obj("A", 1, 100, 100))
        Form.LeftClick(120, 120)
        Form.Key(Keys.D2)
        Assert.Equal(4, SharedState.LayerMask)
        ' The object stays at 116, so D2 also cleared the selection.
        Form.Key(Keys.Right)
        Assert.Equal({116}, Xs())
        SharedState.LayerMask = 3
        Form.Key(Keys.D1)
        Assert.Equal(0, SharedState.LayerMask)
        Form.Key(Keys.S)
        Assert.Equal(65535, SharedState.LayerMask)
        Form.Key(Keys.S)
        Assert.Equal(65534, SharedState.LayerMask)
    End Sub

    <Fact>
    Sub AddMode_TogglesLayersOnTop_AndLeavingKeepsTheLastChosen()
        Dim Form As New TestForm(&H400)
        Form.Key(Keys.G, Keys.G)
        Assert.Equal(&H400, SharedState.LayerMask)
        Form.Key(Keys.G, Keys.D1, Keys.D4)
        ' In add mode, D1 and D4 OR 2 and &H10 onto &H400, giving &H412. Leaving add mode drops
        ' the 2 and keeps &H410.
        Assert.Equal(&H412, SharedState.LayerMask)
        Form.Key(Keys.G)
        Assert.Equal(&H410, SharedState.LayerMask)
    End Sub

    <Fact>
    Sub Frame_SelectsVisibleNamedObjectsInside_AndAClickOnOneKeepsThem()
        Dim Form As New TestForm(1, Obj("A", 1, 100, 100), Obj("B", 1, 150, 150), Obj("Hidden", 2, 120, 120), Obj(Nothing, 1, 130, 130), Obj("Outside", 1, 300, 300))
        ' After the +16 shift, only A (116 to 135) and B (166 to 185) lie inside the frame from
        ' 110 to 200. Hidden is on layer 2, the unnamed object can't be selected, and Outside
        ' starts at 316.
        Form.Drag(MouseButtons.Left, 110, 110, 200, 200)
        Form.LeftClick(120, 120)
        Form.Key(Keys.Right)
        ' The click lands on A, which is already selected, so Right moves A and B together.
        Assert.Equal({117, 167, 136, 146, 316}, Xs())
    End Sub

    <Fact>
    Sub Click_SelectsTheTopmostVisibleNamedObject_AndGroundOrUnnamedClearsIt()
        Dim Form As New TestForm(1, Obj("Below", 1, 100, 100), Obj("Above", 1, 105, 100), Obj("Hidden", 2, 105, 100), Obj(Nothing, 1, 300, 100))
        ' Below spans 116 to 135 and Above spans 121 to 140, so x 130 hits both, and Above wins
        ' because it comes later in the list. Hidden covers the same place, but mask 1 excludes
        ' it.
        Form.LeftClick(130, 120)
        Form.Key(Keys.Right)
        Assert.Equal({116, 122, 121, 316}, Xs())
        ' The unnamed object covers 316 to 335, so the click hits it and clears the selection.
        Form.LeftClick(320, 120)
        Form.Key(Keys.Right)
        Assert.Equal({116, 122, 121, 316}, Xs())
    End Sub

    <Fact>
    Sub Drag_MovesTheWholeSelectionWithTheGrabPoint_AndArrowsByOnePixel()
        Dim Form As New TestForm(1, Obj("A", 1, 100, 100), Obj("B", 1, 150, 120))
        Form.Drag(MouseButtons.Left, 110, 110, 200, 200)
        ' Grabbing B at 170,140 and releasing at 180,160 adds 10,20 to both objects: A goes to
        ' 126,136 and B to 176,156. Up and Left then take one from each.
        Form.Drag(MouseButtons.Left, 170, 140, 180, 160)
        Form.Key(Keys.Up, Keys.Left)
        Assert.Equal({New Point(125, 135), New Point(175, 155)}, SharedState.Objects.Select(Function(MapObj) New Point(MapObj.Weapon_X, MapObj.Weapon_Y)))
    End Sub

    <Fact>
    Sub Guides_AddSelectMoveDeleteHide()
        Dim Form As New TestForm(1)
        Form.Key(Keys.Insert, Keys.Right, Keys.Right)
        Assert.Equal({Other, Selected}, Guides(Form, 8, 10))
        Form.Key(Keys.PageDown, Keys.PageDown)
        Assert.Equal({Selected, Other}, Guides(Form, 8, 10))
        Form.Key(Keys.PageUp, Keys.PageUp, Keys.Delete, Keys.Delete)
        Assert.Equal({Selected, None}, Guides(Form, 8, 10))
        ' After the right-button drag to x 320, column 8 is empty and the selected guide is at
        ' 320.
        Form.Drag(MouseButtons.Right, 300, 150, 320, 150)
        Assert.Equal({None, Selected}, Guides(Form, 8, 320))
        Form.Key(Keys.R)
        Assert.Equal({None}, Guides(Form, 320))
    End Sub

    <Fact>
    Sub Delete_OfAMiddleGuide_SelectsTheNextOne()
        Dim Form As New TestForm(1)
        ' After this sequence, the guide at 8 is left unselected, column 10 is empty, and the
        ' selected guide is at 12.
        Form.Key(Keys.Insert, Keys.Right, Keys.Right, Keys.Insert, Keys.Right, Keys.Right, Keys.Right, Keys.Right, Keys.PageDown, Keys.Delete)
        Assert.Equal({Other, None, Selected}, Guides(Form, 8, 10, 12))
    End Sub
End Class
