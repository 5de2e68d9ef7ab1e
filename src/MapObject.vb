''' <summary>
''' One object of the level file. A class, so the selection of frmWeapons and
''' SharedState.Objects hold the same instances.
''' </summary>
Public Class MapObject
    ''' <summary>
    ''' Nothing for an object that is drawn but never selected.
    ''' </summary>
    Public Weapon_Name As String
    ''' <summary>
    ''' 0 to 2, the index into the type offsets of frmWeapons.
    ''' </summary>
    Public Weapon_Type As Integer
    Public Weapon_Layer As Integer
    Public Weapon_X As Integer
    Public Weapon_Y As Integer
    Public Weapon_DR_X As Integer
    Public Weapon_DR_Y As Integer
    Public Weapon_MapIMG_Width As Integer
    Public Weapon_MapIMG_Height As Integer
    Public Weapon_Image As Image
End Class
