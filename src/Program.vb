Module Program
    ''' <summary>
    ''' Opens the weapons dialog on the level file given as first argument, one object a line:
    ''' Name;Type;Layer;X;Y;DR_X;DR_Y;Width;Height. An empty name stands for an object without one.
    ''' Only when the dialog returns OK are the objects written back, in the same format.
    ''' </summary>
    Sub Main(ByVal Args() As String)
        SharedState.Objects = New List(Of MapObject)
        For Each Line As String In IO.File.ReadAllLines(Args(0))
            Dim Fields() As String = Line.Split(";"c)
            Dim MapObj As New MapObject
            MapObj.Weapon_Name = If(Fields(0) = "", Nothing, Fields(0))
            MapObj.Weapon_Type = CInt(Fields(1))
            MapObj.Weapon_Layer = CInt(Fields(2))
            MapObj.Weapon_X = CInt(Fields(3))
            MapObj.Weapon_Y = CInt(Fields(4))
            MapObj.Weapon_DR_X = CInt(Fields(5))
            MapObj.Weapon_DR_Y = CInt(Fields(6))
            MapObj.Weapon_MapIMG_Width = CInt(Fields(7))
            MapObj.Weapon_MapIMG_Height = CInt(Fields(8))
            ' Die Waffengrafik fehlt: eine einfarbige Fläche in Objektgröße steht an ihrer Stelle.
            MapObj.Weapon_Image = New Bitmap(MapObj.Weapon_MapIMG_Width, MapObj.Weapon_MapIMG_Height)
            Using G As Graphics = Graphics.FromImage(MapObj.Weapon_Image)
                G.Clear(Color.SteelBlue)
            End Using
            SharedState.Objects.Add(MapObj)
        Next
        ' Alle sechzehn Ebenen sichtbar, wie nach der Taste S.
        SharedState.LayerMask = 65535

        Using Dialog As New frmWeapons
            If Dialog.ShowDialog() = DialogResult.OK Then
                ' picOk_Click hat die Verschiebungen der Typen schon wieder abgezogen.
                Dim Lines As New List(Of String)
                For Each MapObj As MapObject In SharedState.Objects
                    Lines.Add(String.Join(";", MapObj.Weapon_Name, MapObj.Weapon_Type, MapObj.Weapon_Layer, MapObj.Weapon_X, MapObj.Weapon_Y, _
                        MapObj.Weapon_DR_X, MapObj.Weapon_DR_Y, MapObj.Weapon_MapIMG_Width, MapObj.Weapon_MapIMG_Height))
                Next
                IO.File.WriteAllLines(Args(0), Lines)
            End If
        End Using
    End Sub
End Module
