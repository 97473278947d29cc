''' <summary>
''' Shows an out of hours run's start and end times and the time left while it waits or works.
''' Start Now and Abort set outofhours.proceed and outofhours.abort, which the run polls.
''' </summary>
Public Class countDownForm
    Private Sub cmdProceed_Click(sender As Object, e As EventArgs) Handles cmdProceed.Click
        outofhours.proceed = True
    End Sub

    Private Sub cmdAbort_Click(sender As Object, e As EventArgs) Handles cmdAbort.Click
        outofhours.abort = True
    End Sub
End Class
