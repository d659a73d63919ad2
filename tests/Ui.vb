Imports System.Reflection

''' <summary>
''' Answers the program's message boxes and acts on its modal screens while they are open: a
''' timer on the test's UI thread looks at the open forms, the way a user would.
''' </summary>
Friend Module Ui

    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Failures As New List(Of Exception)
    Private ReadOnly queAnswers As New Queue(Of DialogResult)
    ''' <summary>Runs once, when the next message box is shown and before it is answered.</summary>
    Public BeforeAnswer As Action
    Private ReadOnly lstHandlers As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private ReadOnly lstDone As New List(Of Form)
    Private dtmDeadline As Date
    Private WithEvents tmrPoll As Timer

    Public Sub Reset()
        Messages.Clear()
        Failures.Clear()
        queAnswers.Clear()
        BeforeAnswer = Nothing
        lstHandlers.Clear()
        lstDone.Clear()
        dtmDeadline = Now.AddSeconds(90)
        If tmrPoll Is Nothing Then
            tmrPoll = New Timer With {.Interval = 50}
            tmrPoll.Start()
            AddHandler Application.ThreadException, Sub(s, e) Failures.Add(e.Exception)
        End If
    End Sub

    ''' <summary>The buttons pressed on the next message boxes, in order; the first button after that.</summary>
    Public Sub Answer(ByVal ParamArray Results() As DialogResult)
        For Each objResult As DialogResult In Results
            queAnswers.Enqueue(objResult)
        Next
    End Sub

    ''' <summary>Runs the action once, on the next screen of that type that is shown.</summary>
    Public Sub OnForm(Of T As Form)(ByVal Action As Action(Of T))
        lstHandlers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) Action(CType(f, T))))
    End Sub

    ''' <summary>Fails the test with the first error raised on a screen.</summary>
    Public Sub Check()
        If Failures.Count > 0 Then Throw New Exception("Failure on a screen", Failures(0))
        If lstHandlers.Count > 0 Then Throw New Exception(lstHandlers(0).Key.Name & " was not shown")
    End Sub

    Private Sub tmrPoll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPoll.Tick
        ' An exception that leaves a tick stops the timer for good.
        Try
            Poll()
        Catch ex As Exception
            Failures.Add(ex)
        End Try
    End Sub

    Private Function OpenForms() As List(Of Form)
        Dim arrForms As New List(Of Form)
        For Each frmOpen As Form In Application.OpenForms
            arrForms.Add(frmOpen)
        Next
        Return arrForms
    End Function

    Private Sub Poll()
        If Now > dtmDeadline Then
            If Failures.Count = 0 Then Failures.Add(New TimeoutException("The screens did not finish in time"))
            Abort()
            Return
        End If
        For Each frmOpen As Form In OpenForms()
            If Not frmOpen.Visible OrElse lstDone.Contains(frmOpen) Then Continue For
            If frmOpen.GetType.Name = "MessageBoxForm" Then
                lstDone.Add(frmOpen)
                Messages.Add(MessageText(frmOpen))
                If BeforeAnswer IsNot Nothing Then BeforeAnswer()
                BeforeAnswer = Nothing
                Press(frmOpen, If(queAnswers.Count > 0, queAnswers.Dequeue(), DialogResult.None))
                Return
            End If
            For Each objHandler In lstHandlers
                If objHandler.Key Is frmOpen.GetType Then
                    lstDone.Add(frmOpen)
                    lstHandlers.Remove(objHandler)
                    ' Run after this tick: the timer does not tick again while a tick runs.
                    Dim objAction As Action(Of Form) = objHandler.Value
                    Dim frmTarget As Form = frmOpen
                    frmOpen.BeginInvoke(New Action(Sub() Run(objAction, frmTarget)))
                    Return
                End If
            Next
        Next
    End Sub

    Private Sub Run(ByVal Action As Action(Of Form), ByVal Target As Form)
        Try
            Action(Target)
        Catch ex As Exception
            Failures.Add(ex)
            Abort()
        End Try
    End Sub

    ''' <summary>Closes every open screen so that a failed test ends: Main quits.</summary>
    Private Sub Abort()
        lstHandlers.Clear()
        For Each frmOpen As Form In OpenForms()
            Dim objField As FieldInfo = frmOpen.GetType.GetField("booClosing", BindingFlags.Instance Or BindingFlags.NonPublic)
            If objField IsNot Nothing Then objField.SetValue(frmOpen, True)
            If frmOpen.Modal Then frmOpen.DialogResult = If(TypeOf frmOpen Is FormMain, DialogResult.OK, DialogResult.Cancel)
        Next
    End Sub

    Private Function MessageText(ByVal frmBox As Form) As String
        For Each objField As FieldInfo In frmBox.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            If objField.FieldType Is GetType(String) AndAlso objField.Name.Contains("text") Then
                Return CStr(objField.GetValue(frmBox))
            End If
        Next
        Return frmBox.Text
    End Function

    Private Sub Press(ByVal frmBox As Form, ByVal Result As DialogResult)
        Dim objFallback As Button = Nothing
        For Each ctlButton As Control In frmBox.Controls
            If TypeOf ctlButton Is Button Then
                If objFallback Is Nothing Then objFallback = CType(ctlButton, Button)
                If ctlButton.Text = Result.ToString Then
                    CType(ctlButton, Button).PerformClick()
                    Return
                End If
            End If
        Next
        objFallback.PerformClick()
    End Sub

End Module
