''' <summary>
''' Shows the map objects in SharedState.Objects and lets the user select and move them, and place
''' guide grid lines; everything is drawn in the Paint handler. Load shifts each object's
''' Weapon_X/Weapon_Y by the m_Wall_Sizes entry for its Weapon_Type, and picOk_Click subtracts it
''' again, so positions inside the form are offset ones. Mouse handlers pick single objects by hit
''' test, or groups by a rubber band rectangle that Paint computes and MouseUp reads. Dragging or
''' arrow keys move the selection, and keys also edit SharedState.LayerMask, whose set bits decide
''' which objects are shown and selectable.
''' </summary>
Public Class frmWeapons
    Private m_Pen_Rect_Mark, m_Pen_Grid, m_Pen_Grid_Selected As Pen
    Private m_Brush_Rectangle As Brush

    ''' <summary>
    ''' Per-type position offsets indexed by MapObject.Weapon_Type, so that value must be 0 to 2;
    ''' added on Load and removed on OK.
    ''' </summary>
    Private m_Wall_Sizes() As Point
    ''' <summary>
    ''' Rubber band start corner; Integer.MinValue in m_X_Pos means no rectangle drag is in
    ''' progress.
    ''' </summary>
    Private m_X_Pos As Integer
    Private m_Y_Pos As Integer
    ''' <summary>
    ''' Moving corner of the rubber band, updated by MouseMove.
    ''' </summary>
    Private m_X_Last_Pos As Integer
    Private m_Y_Last_Pos As Integer
    ''' <summary>
    ''' Normalized rubber band rectangle, rebuilt in each Paint and read by MouseUp to pick objects.
    ''' </summary>
    Private m_Rect_Mark As Rectangle


    Private m_Show_Grid As Boolean
    ''' <summary>
    ''' Each grid point draws one vertical and one horizontal line; the selected one is moved by the
    ''' right mouse button and arrow keys. The array never drops below one entry.
    ''' </summary>
    Private m_Selected_Grid_Index As Integer
    Private m_Editor_Grid() As Point

    ''' <summary>
    ''' When True, digit keys toggle layers into the mask; when False, a digit shows that layer
    ''' alone or hides it if it was the one shown.
    ''' </summary>
    Private m_Add_Layers As Boolean
    ''' <summary>
    ''' Bit of the last layer chosen by a digit key; it starts as the mask's low ten bits, so it can
    ''' hold several bits until a digit is pressed.
    ''' </summary>
    Private m_Selected_Layer As Integer
    ''' <summary>
    ''' Holds the same object references as SharedState.Objects (compared with Is below), so
    ''' changing an entry moves the shared object.
    ''' </summary>
    Private m_Selected_Weapon As List(Of MapObject)

    ''' <summary>
    ''' Drag anchor in m_Selected_Weapon; dragging keeps this object at the stored distance from the
    ''' cursor and moves the others by the same amount.
    ''' </summary>
    Private m_Selected_Weapon_Index_First As Integer
    Private m_Selected_Weapon_Distance_X As Integer
    Private m_Selected_Weapon_Distance_Y As Integer

    Private Sub frmWeapons_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' GDI-OBJEKTE FÜR DAS FORMULAR ERSTELLEN.
        m_Pen_Rect_Mark = New Pen(Color.Red)
        m_Pen_Rect_Mark.DashStyle = Drawing2D.DashStyle.Dot

        m_Pen_Grid = New Pen(Color.Green)
        m_Pen_Grid.DashStyle = Drawing2D.DashStyle.Dash

        m_Pen_Grid_Selected = New Pen(Color.GreenYellow)
        m_Pen_Grid_Selected.DashStyle = Drawing2D.DashStyle.Dash

        m_Brush_Rectangle = New SolidBrush(Color.FromArgb(64, Color.Red))

        ' Offsets applied below; picOk_Click subtracts the same table, so both steps depend on it
        ' staying unchanged.
        m_Wall_Sizes = {New Point(16, 16), New Point(440, 0), New Point(110, 221)}

        ' Maus-Positions:
        m_X_Pos = Integer.MinValue

        ' Eigenschaften def.
        m_Show_Grid = True
        m_Selected_Grid_Index = 0
        m_Editor_Grid = {New Point(8, 8)}
        m_Add_Layers = False
        ' Starts from the layers already enabled in the shared mask (bits 0 to 9).
        m_Selected_Layer = SharedState.LayerMask And &H3FF

        ' Liste der ausgewählten Waffen:
        m_Selected_Weapon = New List(Of MapObject)

        ' Shifts every shared object into form coordinates; only picOk_Click reverses this.
        For I = 0 To SharedState.Objects.Count - 1
            Dim MapObj As MapObject = SharedState.Objects(I)
            MapObj.Weapon_X += m_Wall_Sizes(MapObj.Weapon_Type).X
            MapObj.Weapon_Y += m_Wall_Sizes(MapObj.Weapon_Type).Y
        Next
    End Sub

    Private Sub frmWeapons_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        e.Graphics.Clear(Me.BackColor)

        ' Alle Waffen aus der Leveldatei zeichnen:
        For I = 0 To SharedState.Objects.Count - 1
            Dim MapObj As MapObject = SharedState.Objects(I)
            If CBool(MapObj.Weapon_Layer And SharedState.LayerMask) Then ' Nur solange wie die Ebene auch aktiv ist!
                ' Objects are drawn in list order, so later ones cover earlier ones; the image's
                ' top-left corner is the reference point minus the Weapon_DR offset.
                e.Graphics.DrawImage(MapObj.Weapon_Image, MapObj.Weapon_X - MapObj.Weapon_DR_X, MapObj.Weapon_Y - MapObj.Weapon_DR_Y)
            End If
        Next I

        ' Overlays each selected object with a translucent rectangle and lists their names along
        ' the bottom edge.
        If Me.m_Selected_Weapon.Count > 0 Then
            Dim Text As String = String.Empty
            For I = 0 To Me.m_Selected_Weapon.Count - 1
                Dim MapObj As MapObject = Me.m_Selected_Weapon(I)
                Text += ", " & MapObj.Weapon_Name

                e.Graphics.FillRectangle(m_Brush_Rectangle, New Rectangle(MapObj.Weapon_X - MapObj.Weapon_DR_X, MapObj.Weapon_Y - MapObj.Weapon_DR_Y, MapObj.Weapon_MapIMG_Width, MapObj.Weapon_MapIMG_Height))
            Next

            ' Text begins with ", ", which is dropped by Substring(2); above 64 characters, 61
            ' name characters plus "..." are kept, e.g. a 70-character Text becomes 64.
            If Text.Length <= 64 Then
                Text = Text.Substring(2)
            Else
                Text = Text.Substring(2, 61) + "..."
            End If
            e.Graphics.DrawString(Text, Me.Font, Brushes.White, 16.0F, Me.ClientRectangle.Height - Me.Font.Height - 16.0F)
        End If

        ' Raster zeichnen:
        If m_Show_Grid Then
            For I = 0 To Me.m_Editor_Grid.GetUpperBound(0)
                Dim Pen As Pen
                ' The selected grid point is highlighted only when no object is selected, because
                ' only then do the arrow keys move it.
                If I = m_Selected_Grid_Index And m_Selected_Weapon.Count = 0 Then
                    Pen = Me.m_Pen_Grid_Selected
                Else
                    Pen = Me.m_Pen_Grid
                End If
                e.Graphics.DrawLine(Pen, Me.m_Editor_Grid(I).X, 0, Me.m_Editor_Grid(I).X, Me.ClientRectangle.Height)
                e.Graphics.DrawLine(Pen, 0, Me.m_Editor_Grid(I).Y, Me.ClientRectangle.Width, Me.m_Editor_Grid(I).Y)
            Next
        End If

        ' Builds the rectangle from the two corners in either drag direction, e.g. start (50,40)
        ' and cursor (20,70) give X 20, Y 40, width 30, height 30. If either axis has not moved,
        ' Paint returns and m_Rect_Mark keeps its last value, which after MouseDown is
        ' Rectangle.Empty.
        If m_X_Pos <> Integer.MinValue Then
            If m_X_Pos < m_X_Last_Pos Then
                m_Rect_Mark.X = m_X_Pos
            ElseIf m_X_Pos > m_X_Last_Pos Then
                m_Rect_Mark.X = m_X_Last_Pos
            Else
                Return
            End If

            If m_Y_Pos < m_Y_Last_Pos Then
                m_Rect_Mark.Y = m_Y_Pos
            ElseIf m_Y_Pos > m_Y_Last_Pos Then
                m_Rect_Mark.Y = m_Y_Last_Pos
            Else
                Return
            End If
            m_Rect_Mark.Width = Math.Abs(m_X_Pos - m_X_Last_Pos)
            m_Rect_Mark.Height = Math.Abs(m_Y_Pos - m_Y_Last_Pos)
            e.Graphics.DrawRectangle(Me.m_Pen_Rect_Mark, m_Rect_Mark)
        End If
    End Sub

    Private Sub frmWeapons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Digit keys 0 to 9 map to layer bits 0 to 9 of SharedState.LayerMask.
        If e.KeyCode >= System.Windows.Forms.Keys.D0 And e.KeyCode <= System.Windows.Forms.Keys.D9 Then
            m_Selected_Layer = 1 << (e.KeyCode - System.Windows.Forms.Keys.D0)
            If Not m_Add_Layers Then
                ' Clears every other layer bit so the XOR below leaves only the chosen layer on,
                ' or turns it off. Mask &H5 with key 3 gives 0, then &H8; mask &H8 with key 3
                ' gives &H8, then 0. Bits above 9 are kept.
                SharedState.LayerMask = SharedState.LayerMask And (Not &H3FF Or m_Selected_Layer)
            End If
            SharedState.LayerMask = SharedState.LayerMask Xor m_Selected_Layer
            ' A layer change drops the selection.
            If m_Selected_Weapon.Count > 0 Then
                m_Selected_Weapon.Clear()
            End If
        ElseIf e.KeyCode = Keys.G Then
            m_Add_Layers = Not m_Add_Layers
            ' Leaving add mode reduces the layer bits to those in m_Selected_Layer, or clears them
            ' all if it is zero.
            If Not m_Add_Layers Then
                If m_Selected_Layer = 0 Then
                    SharedState.LayerMask = SharedState.LayerMask And Not &H3FF
                Else
                    SharedState.LayerMask = SharedState.LayerMask And (Not &H3FF Or m_Selected_Layer)
                End If
            End If
            If m_Selected_Weapon.Count > 0 Then
                m_Selected_Weapon.Clear()
            End If
        ElseIf e.KeyCode = Keys.S Then
            ' Replaces the mask with all 16 low bits set and bit 0 flipped from its current state;
            ' higher bits are cleared.
            If (SharedState.LayerMask And 1) = 0 Then
                SharedState.LayerMask = 65535
            Else
                SharedState.LayerMask = 65534
            End If
            If m_Selected_Weapon.Count > 0 Then
                m_Selected_Weapon.Clear()
            End If
        ElseIf e.KeyCode = Keys.R Then
            m_Show_Grid = Not m_Show_Grid
        ElseIf e.KeyCode = Keys.Insert Then
            ' Appends a grid point at (8,8) and selects it; ReDim Preserve with the old length as
            ' upper bound grows the array by one.
            m_Selected_Grid_Index = m_Editor_Grid.Length
            ReDim Preserve m_Editor_Grid(m_Selected_Grid_Index)
            m_Editor_Grid(m_Selected_Grid_Index) = New Point(8, 8)
        ElseIf e.KeyCode = Keys.Delete Then
            ' Keeps at least one grid point. Removing the last entry moves the selection back one;
            ' otherwise later entries shift down and the same index selects the next point.
            If m_Editor_Grid.Length > 1 Then
                If m_Selected_Grid_Index = m_Editor_Grid.GetUpperBound(0) Then
                    m_Selected_Grid_Index -= 1
                    ReDim Preserve m_Editor_Grid(m_Selected_Grid_Index)
                Else
                    For I = m_Selected_Grid_Index To m_Editor_Grid.GetUpperBound(0) - 1
                        m_Editor_Grid(I) = m_Editor_Grid(I + 1)
                    Next
                    ReDim Preserve m_Editor_Grid(m_Editor_Grid.GetUpperBound(0) - 1)
                End If
            End If
        ElseIf e.KeyCode = Keys.PageUp Then
            ' The selection index is clamped between 0 and the upper bound.
            m_Selected_Grid_Index += 1
            If m_Selected_Grid_Index > m_Editor_Grid.GetUpperBound(0) Then
                m_Selected_Grid_Index = m_Editor_Grid.GetUpperBound(0)
            End If
        ElseIf e.KeyCode = Keys.PageDown Then
            m_Selected_Grid_Index -= 1
            If m_Selected_Grid_Index < 0 Then
                m_Selected_Grid_Index = 0
            End If
        ElseIf m_Selected_Weapon.Count > 0 Then
            If e.KeyCode = Keys.Up Then
                For I = 0 To m_Selected_Weapon.Count - 1
                    m_Selected_Weapon(I).Weapon_Y -= 1
                Next
            ElseIf e.KeyCode = Keys.Down Then
                For I = 0 To m_Selected_Weapon.Count - 1
                    m_Selected_Weapon(I).Weapon_Y += 1
                Next
            ElseIf e.KeyCode = Keys.Left Then
                For I = 0 To m_Selected_Weapon.Count - 1
                    m_Selected_Weapon(I).Weapon_X -= 1
                Next
            ElseIf e.KeyCode = Keys.Right Then
                For I = 0 To m_Selected_Weapon.Count - 1
                    m_Selected_Weapon(I).Weapon_X += 1
                Next
            Else
                Return
            End If
        Else
            If e.KeyCode = Keys.Up Then
                m_Editor_Grid(m_Selected_Grid_Index).Y -= 1
            ElseIf e.KeyCode = Keys.Down Then
                m_Editor_Grid(m_Selected_Grid_Index).Y += 1
            ElseIf e.KeyCode = Keys.Left Then
                m_Editor_Grid(m_Selected_Grid_Index).X -= 1
            ElseIf e.KeyCode = Keys.Right Then
                m_Editor_Grid(m_Selected_Grid_Index).X += 1
            Else
                Return
            End If
        End If
        Me.Refresh()
    End Sub

    Private Sub frmWeapons_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim Mouse_RightButton As Boolean
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Scans in reverse of the drawing order, so the topmost visible, named object under
            ' the cursor wins.
            For I = SharedState.Objects.Count - 1 To 0 Step -1
                Dim MapObj As MapObject = SharedState.Objects(I)
                If CBool(MapObj.Weapon_Layer And SharedState.LayerMask) AndAlso MapObj.Weapon_Name IsNot Nothing Then
                    Dim X As Integer = MapObj.Weapon_X - MapObj.Weapon_DR_X
                    ' The hit test uses the image rectangle, excluding its right and bottom edges.
                    If (e.X >= X) AndAlso (e.X < X + MapObj.Weapon_MapIMG_Width) Then
                        Dim Y As Integer = MapObj.Weapon_Y - MapObj.Weapon_DR_Y
                        If (e.Y >= Y) AndAlso (e.Y < Y + MapObj.Weapon_MapIMG_Height) Then

                            ' Clicking an object already in the selection keeps the group and
                            ' makes that object the anchor; clicking any other object replaces the
                            ' selection with it.
                            If m_Selected_Weapon.Count = 0 Then
                                m_Selected_Weapon.Add(MapObj)
                                m_Selected_Weapon_Index_First = 0
                            Else
                                ' Ausgewähltes Objekt finden:
                                m_Selected_Weapon_Index_First = m_Selected_Weapon.Count - 1
                                While m_Selected_Weapon_Index_First >= 0
                                    If m_Selected_Weapon(m_Selected_Weapon_Index_First) Is MapObj Then
                                        Exit While
                                    Else
                                        m_Selected_Weapon_Index_First -= 1
                                    End If
                                End While
                                If m_Selected_Weapon_Index_First = -1 Then
                                    ' Index nicht gefunden, sondern ein anderes Objekt anklicken;
                                    ' also die aktuelle Auswal aufheben und das neue Objekt bearbeiten.
                                    m_Selected_Weapon.Clear()
                                    m_Selected_Weapon.Add(MapObj)
                                    m_Selected_Weapon_Index_First = 0
                                End If
                            End If

                            ' Offset between the object's reference point and the cursor, held
                            ' constant while dragging.
                            m_Selected_Weapon_Distance_X = MapObj.Weapon_X - e.X
                            m_Selected_Weapon_Distance_Y = MapObj.Weapon_Y - e.Y

                            Me.Refresh()
                            ' Returning skips the rubber band start and the selection clearing
                            ' below.
                            Return
                        End If
                    End If
                End If
            Next
            ' Markierungsrechteck setzen:
            m_X_Pos = e.X
            ' Clicking empty space starts a rubber band with an empty rectangle, so a click
            ' without dragging selects nothing on MouseUp.
            m_Y_Pos = e.Y
            m_X_Last_Pos = e.X
            m_Rect_Mark = Rectangle.Empty
        ElseIf e.Button = MouseButtons.Right Then
            ' Right click moves the selected grid point to the cursor.
            With Me.m_Editor_Grid(m_Selected_Grid_Index)
                .X = e.X
                .Y = e.Y
            End With
            Me.Refresh()
            Mouse_RightButton = True
        End If

        ' Klick außerhalb einer Waffe, kein Rechteck, dann eventuell die Auswahl der Waffen löschen:
        If m_Selected_Weapon.Count > 0 Then
            ' Reached only when no object was hit, so any earlier selection is dropped; the
            ' right-button path has already refreshed.
            m_Selected_Weapon.Clear()
            If Not Mouse_RightButton Then
                Me.Refresh()
            End If
        End If
    End Sub


    Private Sub frmWeapons_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Drags are ignored while the cursor is outside the client area.
        If Me.ClientRectangle.Contains(e.X, e.Y) Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If m_Selected_Weapon.Count > 0 Then
                    ' Moves the anchor back to its grabbed offset and applies the same delta to
                    ' all selected objects: anchor X 100 grabbed at 90 (offset 10), cursor at 95
                    ' gives 95 + 10 - 100 = 5.
                    Dim distX As Integer = e.X + Me.m_Selected_Weapon_Distance_X - m_Selected_Weapon(m_Selected_Weapon_Index_First).Weapon_X
                    Dim distY As Integer = e.Y + Me.m_Selected_Weapon_Distance_Y - m_Selected_Weapon(m_Selected_Weapon_Index_First).Weapon_Y

                    For I = 0 To Me.m_Selected_Weapon.Count - 1
                        m_Selected_Weapon(I).Weapon_X += distX
                        m_Selected_Weapon(I).Weapon_Y += distY
                    Next
                    Me.Refresh()
                ElseIf m_X_Pos <> Integer.MinValue Then
                    ' Updates the moving corner; Paint turns it into m_Rect_Mark.
                    m_X_Last_Pos = e.X
                    m_Y_Last_Pos = e.Y
                    Me.Refresh()
                End If
            ElseIf e.Button = MouseButtons.Right Then
                ' Right drag keeps the selected grid point under the cursor.
                With Me.m_Editor_Grid(m_Selected_Grid_Index)
                    .X = e.X
                    .Y = e.Y
                End With
                Me.Refresh()
            End If
        End If
    End Sub

    Private Sub frmWeapons_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso m_X_Pos <> Integer.MinValue Then
            For I = 0 To SharedState.Objects.Count - 1
                Dim MapObj As MapObject = SharedState.Objects(I)
                ' Picks objects whose reference point, not their image, lies in the rectangle from
                ' the last Paint, on a visible layer and with a name. MouseDown has already
                ' emptied the selection.
                If m_Rect_Mark.Contains(MapObj.Weapon_X, MapObj.Weapon_Y) AndAlso _
                    CBool(MapObj.Weapon_Layer And SharedState.LayerMask) AndAlso _
                    MapObj.Weapon_Name IsNot Nothing Then
                    m_Selected_Weapon.Add(MapObj)
                End If
            Next

            ' Ends the rubber band and makes the first picked object the drag anchor.
            m_X_Pos = Integer.MinValue
            m_Selected_Weapon_Index_First = 0
            Me.Refresh()
        End If
    End Sub

    Private Sub picOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picOk.Click
        ' Position fixieren, ehe die Position für die Waffen verändert.
        For I = 0 To SharedState.Objects.Count - 1
            Dim MapObj As MapObject = SharedState.Objects(I)
            ' Undoes the Load offsets while keeping any moves made in the form, before the dialog
            ' closes with OK.
            MapObj.Weapon_X -= m_Wall_Sizes(MapObj.Weapon_Type).X
            MapObj.Weapon_Y -= m_Wall_Sizes(MapObj.Weapon_Type).Y
        Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
