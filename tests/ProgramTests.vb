''' <summary>
''' Runs Main on a three-line temporary level file and, through a one-time Application.Idle hook,
''' records the positions the open dialog shows and checks the file written back, with and without
''' the OK press.
''' </summary>
Public Class ProgramTests
    ''' <summary>
    ''' Runs Sub Main on a level file; once the dialog is open, moves one object, presses picOk
    ''' or not, and closes the dialog.
    ''' </summary>
    <Theory, InlineData(True), InlineData(False)>
    Sub Start_OpensTheDialogOnTheLevel_AndWritesItBackOnlyOnOk(ByVal PressOk As Boolean)
        Dim Level As String = IO.Path.GetTempFileName()
        Dim Original() As String = {"A;0;1;10;20;0;0;8;8", ";1;2;30;40;1;2;8;8", "C;2;4;50;60;0;0;8;8"}
        IO.File.WriteAllLines(Level, Original)
        Dim Shown As New List(Of Point)
        Dim Handler As EventHandler = Nothing
        ' The handler removes itself first, so it runs once, on the dialog's first idle, while
        ' Main is still blocked in ShowDialog.
        Handler = Sub()
                      RemoveHandler Application.Idle, Handler
                      Dim Dialog As frmWeapons = Application.OpenForms.OfType(Of frmWeapons)().Single(Function(Form) Form.Visible)
                      Shown.AddRange(SharedState.Objects.Select(Function(MapObj) New Point(MapObj.Weapon_X, MapObj.Weapon_Y)))
                      SharedState.Objects(0).Weapon_X += 5
                      If PressOk Then
                          GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Dialog.picOk, {EventArgs.Empty})
                      End If
                      Dialog.Close()
                  End Sub
        AddHandler Application.Idle, Handler
        Program.Main({Level})

        Assert.Equal(65535, SharedState.LayerMask)
        ' Each point is the file position plus a shift by type: type 0 adds 16,16 (10,20 becomes
        ' 26,36), type 1 adds 440,0 and type 2 adds 110,221.
        Assert.Equal({New Point(26, 36), New Point(470, 40), New Point(160, 281)}, Shown)
        Assert.Equal(If(PressOk, {"A;0;1;15;20;0;0;8;8", Original(1), Original(2)}, Original), IO.File.ReadAllLines(Level))
        IO.File.Delete(Level)
    End Sub
End Class
