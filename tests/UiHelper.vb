Imports System.Reflection

''' <summary>
''' Drives forms the way a person does: their own event handlers, and modal windows that are
''' answered once they show.
''' </summary>
Friend Module UiHelper
    ''' <summary>
    ''' Calls the (private) handler of that name on the form.
    ''' </summary>
    Function Handler(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Runs the action. Each message box that it opens is closed and its text returned; a dialog
    ''' of type T is handed to answer once, from the dialog's own message loop.
    ''' </summary>
    Function ClosingMessageBoxes(Of T As Form)(ByVal action As Action, ByVal answer As Action(Of T)) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each shown As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If shown.GetType.Name = "MessageBoxForm" Then
                                            texts.Add(CStr(shown.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(shown)))
                                            shown.Close()
                                        ElseIf TypeOf shown Is T AndAlso shown.Modal AndAlso answered.Add(shown) Then
                                            shown.BeginInvoke(Sub() answer(shown))
                                        End If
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

    Function ClosingMessageBoxes(ByVal action As Action) As List(Of String)
        Return ClosingMessageBoxes(Of Form)(action, Sub(dialog) dialog.Close())
    End Function
End Module
