Imports System.Reflection

''' <summary>
''' Drives forms the way a person does: their own event handlers, and modal message boxes that
''' are closed once they show.
''' </summary>
Friend Module UiHelper
    ''' <summary>
    ''' Calls the (private) handler of that name on the form.
    ''' </summary>
    Function Handler(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Runs the action; every message box that it opens is closed, and their texts are returned.
    ''' </summary>
    Function ClosingMessageBoxes(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                                        texts.Add(CStr(box.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Dispose()
        End Try
        Return texts
    End Function
End Module
