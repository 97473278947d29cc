' Holds timer records in the base list alongside a bindable list of profile sums and a list of
' assigned values, and clear empties all three together.
Imports System.ComponentModel


Partial Public Class sizedSortedList
    Inherits ListBase(Of myProjectTimerClass)

    Private domainList As List(Of myProjectTimerClass)
    Private myAssignedValues As List(Of myProjectTimerClass)
    Private _profileSums As List(Of profilSumClass)
    Public bindListProfileSum As BindingList(Of profilSumClass)
    Private bindList As BindingList(Of myProjectTimerClass)

    Public Sub New(ByVal timerList As BindingList(Of myProjectTimerClass))
        MyBase.New()

        myAssignedValues = New List(Of myProjectTimerClass)
        _profileSums = New List(Of profilSumClass)
        ' The BindingList wraps _profileSums without copying it, so both show the same items.
        bindListProfileSum = New BindingList(Of profilSumClass)(_profileSums)
        bindList = timerList

    End Sub

    ''' <summary>
    ''' Shadows hides the base add, so these run only through a sizedSortedList reference.
    ''' </summary>
    Public Shadows Sub add(ByVal user As String, ByVal project As String, ByVal recordTime As Date)
        MyBase.add(New myProjectTimerClass(user, project, recordTime))
    End Sub

    Public Shadows Sub add(ByVal value As myProjectTimerClass)
        MyBase.add(value)
    End Sub
    Public Shadows Sub remove(ByVal value As String)
        MyBase.remove(value)

    End Sub
    Public Shadows Sub clear()
        MyBase.clear()
        ' Clearing through the BindingList also empties _profileSums and notifies bound controls.
        bindListProfileSum.Clear()
        myAssignedValues.Clear()
    End Sub

End Class
