' Runs a Routine's mExecute on a background thread once the form is shown, and shows each state
' change it raises in a progress bar, a label and a log text box. Load creates the Routine before
' Shown starts the thread. State changes are moved to the UI thread before any control is touched,
' and the routine may ask the form to close.
Imports System.Threading

Public Class Main

#Region "Properties"

    Private WithEvents _routine As Routine

#End Region

#Region "Event Handling"

    Private Delegate Sub dStateChange(ByVal iPercentage As Integer?, iLabel As String)

#End Region

#Region "EventHandlers"

    Private Sub hOnFormLoad(iSender As Object, iEventArgs As System.EventArgs) Handles MyBase.Load
        mInitVersion()
        mInitRoutine()
    End Sub


    Private Sub hOnFormShown(iSender As Object, iEventArgs As EventArgs) Handles Me.Shown
        Dim lThread As New Threading.Thread(AddressOf _routine.mExecute)
        lThread.Start()
    End Sub

    Private Sub hOnCloseClick(iSender As Object, iEventArgs As System.EventArgs) Handles wBtnClose.Click
        Me.Close()
    End Sub

    ' Progress
    Private Sub hOnStateChange(ByVal iPercentage As Integer?, iLabel As String) Handles _routine.StateChange
        ' First make sure we're on the main thread
        If Me.InvokeRequired Then
            ' Invoke blocks the worker until this handler has run again on the UI thread.
            Me.Invoke(New dStateChange(AddressOf hOnStateChange), New Object() {iPercentage, iLabel})
            Exit Sub
        End If

        wTxtState.Text += If(wTxtState.Text.Length > 0, vbCrLf, "")
        wTxtState.Text += iLabel
        wTxtState.Text += If(_routine.pResultException IsNot Nothing, vbCrLf & _routine.pResultException.ToString, "")
        wTxtState.Visible = _routine.pResultException IsNot Nothing
        ' Every state change that happens while an exception is set makes the form another 200
        ' pixels taller.
        If wTxtState.Visible Then Me.Height += 200

        If iPercentage.HasValue Then
            ' A negative percentage marks failure: the bar keeps its last value and " - Failed" is
            ' added to the current label.
            If iPercentage >= 0 Then
                wPgbState.Value = iPercentage.Value
                wLblState.Text = iLabel
            Else
                wLblState.Text &= " - Failed"
            End If
        End If

        If _routine.pResultClose Then
            Me.Close()
        End If

        _routine.mWaitProcessFinish()
    End Sub


#End Region

#Region "Initialize"
    Private Sub mInitVersion()
        Dim lVersion As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        wLblVersion.Text = "v" + lVersion.FileVersion
    End Sub

    Private Sub mInitRoutine()
        _routine = New Routine(Me)
    End Sub
#End Region

End Class
