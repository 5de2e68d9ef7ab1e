''' <summary>
''' Layer bit mask and map object list shared with the weapon editor form.
''' </summary>
Module SharedState
    Public LayerMask As Integer
    Public Objects As List(Of MapObject)
End Module
