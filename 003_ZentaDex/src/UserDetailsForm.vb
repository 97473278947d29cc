''' <summary>
''' The first step of registration: go on to the licence request, or browse for a licence file
''' that was sent (Register.askForDetails tells the two apart by the button that closed it).
''' </summary>
Public Class UserDetailsForm
End Class
