''' <summary>
''' The notice the licence check shows when a trial licence has expired or is about to: it only
''' informs, and closing it changes nothing in the check.
''' </summary>
Public Class expiredTrialform
End Class
