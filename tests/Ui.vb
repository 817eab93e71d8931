Imports System.ComponentModel
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the programs' own forms the way a user does: from the output folder, where their files
''' are copied, with mouse and key events raised on the controls.
''' </summary>
Module Ui
    Sub Home()
        ChDir(AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    Function Shown(Of T As Form)(ByVal form As T) As T
        Home()
        form.Show()
        Pump()
        Return form
    End Function

    Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Sub Raise(ByVal ctrl As Control, ByVal name As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctrl, {e})
    End Sub

    Sub Mouse(ByVal ctrl As Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Raise(ctrl, name, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

    Sub Drag(ByVal ctrl As Control, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Mouse(ctrl, "OnMouseDown", x1, y1)
        Mouse(ctrl, "OnMouseMove", (x1 + x2) \ 2, (y1 + y2) \ 2)
        Mouse(ctrl, "OnMouseMove", x2, y2)
        Mouse(ctrl, "OnMouseUp", x2, y2)
    End Sub

    ''' <summary>
    ''' A drag with the real pointer (xdotool): press at from, move, release at target. A drag that
    ''' the release did not end is cancelled with Esc, so that no drop comes after it.
    ''' </summary>
    Sub MouseDrag(ByVal from As Point, ByVal target As Point)
        Dim user As Process = Process.Start("xdotool", String.Format("mousemove {0} {1} sleep 0.3 mousedown 1 sleep 0.3 mousemove {2} {1} sleep 0.3 mousemove {3} {4} sleep 0.5 mouseup 1 sleep 1", from.X, from.Y, from.X - 5, target.X, target.Y))
        Dim stuck As New Timer With {.Interval = 2000}
        AddHandler stuck.Tick, Sub() If user.HasExited Then Process.Start("xdotool", "key Escape").WaitForExit()
        stuck.Start()
        Do Until user.HasExited
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        stuck.Stop()
        Pump()
    End Sub

    Sub Click(ByVal ctrl As Control)
        Raise(ctrl, "OnClick", EventArgs.Empty)
    End Sub

    Sub Key(ByVal ctrl As Control, ByVal keys As Keys)
        Raise(ctrl, "OnKeyDown", New KeyEventArgs(keys))
    End Sub

    ''' <summary>
    ''' A change typed into a property grid row: the value is set and the grid told of it.
    ''' </summary>
    Sub Edit(ByVal grid As PropertyGrid, ByVal name As String, ByVal value As Object)
        Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(grid.SelectedObject)(name)
        Dim old As Object = prop.GetValue(grid.SelectedObject)
        prop.SetValue(grid.SelectedObject, value)
        GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New PropertyValueChangedEventArgs(Nothing, old)})
    End Sub

    Function All(Of T As Control)(ByVal root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In root.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function
End Module

''' <summary>
''' Answers the next file dialog a job opens: types the file name and confirms. Stopping the
''' timer it returns drops the answer when no dialog came.
''' </summary>
Module Dialogs
    Function Answer(ByVal path As String) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Text.Length > 0 AndAlso All(Of Button)(f).Any(Function(b) b.Text = "Save" Or b.Text = "Open") Then
                                       t.Stop()
                                       All(Of ComboBox)(f)(1).Text = path
                                       All(Of Button)(f).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function
End Module
