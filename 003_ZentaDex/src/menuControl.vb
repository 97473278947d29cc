' Builds a numbered list of the add-in tab's ribbon panels and split-button members, shows it as a
' grid of ticks, then re-applies each entry's visibility and saves the hidden names. buildMenuList
' fills two shared lists. allPans groups the entries by panel for the grid. menuList maps each
' row's ID to its live RibbonPanel or RibbonItem, so the form can change the ribbon directly.
' After the dialog closes, Execute walks menuList and writes every hidden name to a '}'-separated
' file, which setMenuVisibilitybyTextFile reads back, hiding each name through
' setMenuItemVisibility.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Collections.Generic


'deals with visibility of menu items
''' <summary>
''' Lists the add-in tab's panels and split-button commands for ticking, applies the ticks to the
''' live ribbon, and saves the hidden names for setMenuVisibilitybyTextFile.
''' </summary>
<CLSCompliant(False)>
<CodeAnalysis.SuppressMessage("Microsoft.Interoperability", "CA1403")>
<Attributes.Transaction(Attributes.TransactionMode.Manual)>
<Attributes.Journaling(Attributes.JournalingMode.NoCommandData)>
Public Class menuControl : Implements IExternalCommand
    ''' <summary>
    ''' Each key is a panel name with the running panel counter in front, and each value holds that
    ''' panel's own entry (absent for Help) followed by its split-button members; cleared and
    ''' rebuilt by buildMenuList.
    ''' </summary>
    Public Shared allPans As New System.Collections.Generic.SortedList(Of String, List(Of myMenuClass))
    ''' <summary>
    ''' Maps a row ID to its live RibbonPanel or RibbonItem; values are Object, so the form's
    ''' Visible and Enabled writes bind at run time, and the IDs match column 3 of the grid.
    ''' </summary>
    Public Shared menuList As New System.Collections.Generic.SortedList(Of Integer, Object)

    ''' <summary>
    ''' Holds the hidden names, each followed by '}'.
    ''' </summary>
    Public Shared menuControlFile As String = Command.arData & "menuControl.txt"

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim menuAll = buildMenuList()
        Dim f As New menuControlForm
        ' One row per entry: column 0 the panel key, 1 the text, 2 the visible tick, 3 the
        ' menuList ID the form uses to reach the ribbon object.
        For x = 0 To menuAll.Count - 1
            Dim menuName = menuAll.ElementAt(x).Key
            ' This local shadows the shared menuList only inside this loop.
            Dim menuList = menuAll.ElementAt(x).Value

            For Each mnu As myMenuClass In menuList
                Dim newrow As New DataGridViewRow
                newrow.CreateCells(f.dgMenu)
                newrow.Cells(0).Value = menuName
                newrow.Cells(1).Value = mnu.Description
                newrow.Cells(2).Value = mnu.Visible
                newrow.Cells(3).Value = mnu.ID
                f.dgMenu.Rows.Add(newrow)
            Next
        Next
        Dim filters As New dgAddFiltersNew(f.dgMenu, Nothing, False, True, 0, False, Nothing, False)
        ' Ticks in the modal dialog change the ribbon objects at once through menuList, so their
        ' Visible values already hold the choices when it closes.
        f.ShowDialog()
        f.Dispose()

        'save menu txt file
        Dim visFALSE As String = ""
        ' Here menuList is the shared map again; e.g. hiding item 'Export' and panel 'Tools'
        ' builds 'Export}Tools}'.
        For Each rbn In menuList.Values
            Dim i = TryCast(rbn, Autodesk.Revit.UI.RibbonItem)
            If i IsNot Nothing Then
                setMenuItemVisibility(i, i.Visible)
                If i.Visible = False Then
                    visFALSE &= i.ItemText & "}"
                End If
            Else
                Dim j = TryCast(rbn, Autodesk.Revit.UI.RibbonPanel)
                If j IsNot Nothing Then
                    setMenuItemVisibility(Nothing, j.Visible, j.Name)
                    If j.Visible = False Then
                        visFALSE &= j.Name & "}"
                    End If
                End If
            End If
        Next
        Utils.textFileWrite(menuControlFile, visFALSE, False, False, True, False, False)

        Return Autodesk.Revit.UI.Result.Succeeded

    End Function

    ''' <summary>
    ''' Splits the saved text on '}' and hides each name; a blank piece is turned away by
    ''' setMenuItemVisibility's blank check.
    ''' </summary>
    Public Shared Function setMenuVisibilitybyTextFile()
        If IO.File.Exists(menuControlFile) Then
            Dim txt = Utils.textFileRead(menuControlFile, True)
            Dim str() = Utils.stringToSingleArray(txt, "}")
            For i = 0 To str.GetUpperBound(0)
                setMenuItemVisibility(Nothing, False, str(i))
            Next
        End If
    End Function
    ''' <summary>
    ''' Looks up a tab entry by text, taking ItemText when an item is given and itemName otherwise.
    ''' A panel or top-level item match is set but the search continues; only a split-button member
    ''' match returns True, so other matches still end in False.
    ''' </summary>
    Public Shared Function setMenuItemVisibility(ribItem As Autodesk.Revit.UI.RibbonItem, vis As Boolean, Optional itemName As String = Nothing) As Boolean
        Dim allp As List(Of Autodesk.Revit.UI.RibbonPanel)
        Try
            allp = MYactiveControlledUIApp.uiapp.GetRibbonPanels(Command.zentadexTab)
        Catch ex As Exception
            Return False
        End Try
        Dim txt As String
        If ribItem IsNot Nothing Then
            txt = ribItem.ItemText
        Else
            txt = itemName
        End If
        ' Empty or whitespace names match nothing.
        If String.IsNullOrWhiteSpace(txt) Then Return False

        For Each pan In allp
            If pan.Name = txt Then
                pan.Visible = vis
            Else
                Dim items As List(Of Autodesk.Revit.UI.RibbonItem) = pan.GetItems
                For Each itm In items
                    If itm.ItemText = txt Then
                        itm.Visible = vis
                    Else
                        Dim myitem As Autodesk.Revit.UI.SplitButton = TryCast(itm, Autodesk.Revit.UI.SplitButton)
                        If myitem IsNot Nothing Then
                            For Each myitem2 In myitem.GetItems
                                If myitem2.ItemText = txt Then
                                    myitem2.Visible = vis
                                    ' When the hidden member is the split button's current one,
                                    ' the first still-visible member becomes current; if none is
                                    ' visible the current button is left unchanged.
                                    If Not vis Then
                                        If myitem.CurrentButton.ItemText = txt Then
                                            For Each subMitm In myitem.GetItems
                                                If subMitm.Visible Then
                                                    myitem.CurrentButton = subMitm
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                    Return True
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Gives each panel and each split-button member an ID from one running counter; plain buttons
    ''' are not listed, and Nothing is returned if the panels cannot be read. E.g. panel A with
    ''' members x and y, then Help: A=1, x=2, y=3, Help uses 4 unlisted.
    ''' </summary>
    Public Shared Function buildMenuList() As System.Collections.Generic.SortedList(Of String, List(Of myMenuClass))

        Dim authlevel = Command.authlevel

        Dim allp As List(Of Autodesk.Revit.UI.RibbonPanel)
        Try
            allp = MYactiveUIDoc.uidoc.Application.GetRibbonPanels(Command.zentadexTab)
        Catch ex As Exception
            Return Nothing
        End Try
        allPans.Clear()
        menuList.Clear()
        Dim ii = 1
        Dim i = 1
        For Each pan In allp
            ' The panel counter in front keeps keys unique even when two panels share a name.
            Dim pp = myPadNum(ii, 2) & ":" & pan.Name
            Dim mlist As New List(Of myMenuClass)
            Dim pp2 As New myMenuClass
            pp2.Panel = pan
            pp2.Description = pan.Name
            pp2.Visible = pan.Visible
            pp2.ID = i
            ' Help still consumes an ID but is never offered for hiding.
            If pan.Name <> "Help" Then
                mlist.Add(pp2)
                menuList.Add(i, pan)
            End If
            i += 1

            For Each itm In pan.GetItems
                Dim myItem As Autodesk.Revit.UI.SplitButton = TryCast(itm, Autodesk.Revit.UI.SplitButton)
                If myItem IsNot Nothing Then

                    For Each myitem2 In myItem.GetItems
                        If myitem2.ItemText <> "Menu Control" Then 'cannot turn off menu control
                            Dim pp4 As New myMenuClass
                            pp4.Item = myitem2
                            pp4.Description = myitem2.ItemText
                            pp4.Visible = myitem2.Visible
                            pp4.ID = i
                            mlist.Add(pp4)
                            menuList.Add(i, myitem2)
                            i += 1
                        End If
                    Next

                End If
            Next
            allPans.Add(pp, mlist)
            ii += 1
        Next
        Return allPans
    End Function

End Class
''' <summary>
''' Wraps one panel or split-button member for the grid; setting Panel or Item copies its name into
''' Description, and setting Visible also writes to whichever ribbon object is held.
''' </summary>
Public Class myMenuClass
    Private mVisible As Boolean
    Public Property Panel As Autodesk.Revit.UI.RibbonPanel
        Get
            Return mPanel
        End Get
        Set(value As Autodesk.Revit.UI.RibbonPanel)
            mPanel = value
            mDesc = value.Name
        End Set
    End Property
    Private mItem As Autodesk.Revit.UI.RibbonButton
    Private mPanel As Autodesk.Revit.UI.RibbonPanel
    Private mDesc As String
    Private mID As Integer
    Public Property ID As Integer
        Get
            Return mID
        End Get
        Set(value As Integer)
            mID = value
        End Set
    End Property
    Public Property Visible As Boolean
        Get
            Return mVisible
        End Get
        Set(value As Boolean)
            mVisible = value
            If mItem IsNot Nothing Then mItem.Visible = value
            If mPanel IsNot Nothing Then mPanel.Visible = value
        End Set
    End Property
    Public Property Item As Autodesk.Revit.UI.RibbonButton
        Get
            Return mItem
        End Get
        Set(value As Autodesk.Revit.UI.RibbonButton)
            mItem = value
            mDesc = value.ItemText
        End Set
    End Property
    Public Property Description As String
        Get
            Return mDesc
        End Get
        Set(value As String)
            mDesc = value
        End Set
    End Property
End Class
