Imports System.Reflection

''' <summary>
''' Drives the control in this process: reads its parts and answers its modal dialogs from a timer.
''' </summary>
Public Module Gui
    Public Function Part(Of T)(ByVal owner As Object, ByVal name As String) As T
        ' Reads a non-public instance property by name. A wrong name makes GetProperty return
        ' Nothing, and the call then throws.
        Return CType(owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(owner, Nothing), T)
    End Function

    Public Sub CallPrivate(ByVal owner As Object, ByVal name As String, ByVal ParamArray args() As Object)
        ' Exceptions thrown by the invoked method arrive wrapped in a TargetInvocationException.
        owner.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(owner, args)
    End Sub

    ''' <summary>
    ''' Runs the step and answers the modal dialogs it opens, one action each, in order.
    ''' </summary>
    Public Sub Answer(ByVal stepToRun As Action, ByVal ParamArray answers() As Action(Of Form))
        Dim nextAnswer As Integer = 0
        Dim handled As New List(Of Form)
        ' This is a Windows Forms timer, so Tick runs on the UI thread. The modal loop of a dialog
        ' opened by stepToRun keeps pumping ticks while that step is blocked.
        Dim ticker As New Timer()
        ticker.Interval = 100
        AddHandler ticker.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        ' Each tick answers at most one visible modal form and
                                        ' then returns. The handled list stops a dialog that is
                                        ' still closing from being answered twice, and dialogs
                                        ' beyond the supplied answers are left alone.
                                        If f.Modal AndAlso f.Visible AndAlso Not handled.Contains(f) AndAlso nextAnswer < answers.Length Then
                                            handled.Add(f)
                                            ' The answer is counted before it runs, so a tick
                                            ' arriving while the action is still executing already
                                            ' sees that answer as taken.
                                            nextAnswer += 1
                                            answers(nextAnswer - 1)(f)
                                            Return
                                        End If
                                    Next
                                End Sub
        ticker.Start()
        Try
            stepToRun()
        Finally
            ticker.Stop()
            ticker.Dispose()
        End Try
        ' Fails when fewer dialogs appeared than answers were supplied.
        Assert.Equal(answers.Length, nextAnswer)
    End Sub

    ''' <summary>
    ''' Searches depth-first: each child is tested, then its descendants, before the next sibling.
    ''' The first match is returned, or Nothing when there is none.
    ''' </summary>
    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal match As Func(Of T, Boolean)) As T
        For Each child As Control In parent.Controls
            Dim found As T = TryCast(child, T)
            If found IsNot Nothing AndAlso match(found) Then Return found
            found = Find(child, match)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Function Click(ByVal text As String) As Action(Of Form)
        ' Removing "&" mnemonic markers lets "Open" match a button labelled "&Open". If no button
        ' matches, the call throws.
        Return Sub(f) Find(Of Button)(f, Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Function

    ''' <summary>
    ''' Types into the dialog's text box and clicks OK.
    ''' </summary>
    Public Function Type(ByVal input As String) As Action(Of Form)
        Return Sub(f)
                   ' The first text box found in the dialog receives the input.
                   Find(Of TextBox)(f, Function(t) True).Text = input
                   Click("OK")(f)
               End Sub
    End Function

    ''' <summary>
    ''' Keeps the message box text, then clicks OK.
    ''' </summary>
    Public Function Read(ByVal seen As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   ' The test above expects the dialog's private msgbox_text field to hold the
                   ' displayed message.
                   seen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                   Click("OK")(f)
               End Sub
    End Function
End Module
