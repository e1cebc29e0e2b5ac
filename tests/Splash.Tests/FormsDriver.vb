Imports System.Reflection

''' <summary>
''' Drives a modal dialog from inside its own message loop: once a form of the type is shown, the
''' steps run as the user's clicks would, and any failure closes the dialog and is raised to the
''' test.
''' </summary>
Friend Module FormsDriver

    Friend Function WhileShown(Of T As Form)(ByVal fnShow As Func(Of DialogResult), ByVal fnSteps As Action(Of T)) As DialogResult
        Dim exFailure As Exception = Nothing
        Dim bolDone As Boolean = False
        Dim fnIdle As EventHandler = Nothing
        fnIdle = Sub(s, e)
                     Dim frm As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(X) X.Visible)
                     If frm Is Nothing OrElse bolDone Then Exit Sub
                     bolDone = True
                     RemoveHandler Application.Idle, fnIdle
                     Try
                         fnSteps(frm)
                     Catch ex As Exception
                         exFailure = ex
                         frm.DialogResult = DialogResult.Abort
                     End Try
                 End Sub
        AddHandler Application.Idle, fnIdle
        ' A dialog left waiting (by a message box, say) is closed after two minutes, so the test fails
        ' rather than hangs
        Dim tmrWatch As New Timer With {.Interval = 120000}
        AddHandler tmrWatch.Tick, Sub()
                                      tmrWatch.Stop()
                                      If exFailure Is Nothing Then exFailure = New TimeoutException("The dialog was still open after two minutes")
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList
                                          frmOpen.Close()
                                      Next
                                  End Sub
        tmrWatch.Start()
        Try
            WhileShown = fnShow()
        Finally
            RemoveHandler Application.Idle, fnIdle
            tmrWatch.Dispose()
        End Try
        If exFailure IsNot Nothing Then Throw New Exception("Dialog step failed: " & exFailure.Message, exFailure)
    End Function

    ''' <summary>
    ''' A private field of the object (of its class or a base class); WithEvents fields are
    ''' properties
    ''' </summary>
    Friend Function Field(Of T)(ByVal obj As Object, ByVal strName As String) As T
        Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly
        Dim objType As Type = obj.GetType
        Do Until objType Is Nothing
            Dim objField As FieldInfo = objType.GetField(strName, FLAGS)
            If objField IsNot Nothing Then Return CType(objField.GetValue(obj), T)
            Dim objProperty As PropertyInfo = objType.GetProperty(strName, FLAGS)
            If objProperty IsNot Nothing Then Return CType(objProperty.GetValue(obj), T)
            objType = objType.BaseType
        Loop
        Throw New MissingFieldException(obj.GetType.Name, strName)
    End Function

    ''' <summary>
    ''' The first control within the control that is of the type and passes the test
    ''' </summary>
    Friend Function Find(Of T As Control)(ByVal ctr As Control, Optional ByVal fnTest As Func(Of T, Boolean) = Nothing) As T
        For Each ctrChild As Control In ctr.Controls
            If TypeOf ctrChild Is T AndAlso (fnTest Is Nothing OrElse fnTest(CType(ctrChild, T))) Then Return CType(ctrChild, T)
            Dim ctrFound As T = Find(ctrChild, fnTest)
            If ctrFound IsNot Nothing Then Return ctrFound
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lets the dialog run until the condition holds (at most 60 seconds)
    ''' </summary>
    Friend Sub WaitFor(ByVal fnCondition As Func(Of Boolean))
        Dim dtEnd As Date = Now.AddSeconds(60)
        Do Until fnCondition()
            If Now > dtEnd Then Throw New TimeoutException("Condition not reached")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Clicks the control as the user would
    ''' </summary>
    Friend Sub Click(ByVal ctr As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctr, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

End Module
