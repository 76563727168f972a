#Region "FORM OPERATION DECLARATION"
Public Class clsForm
    Dim ObjFunction As New clsGeneralFunction

    ''' <summary>
    ''' Members are late-bound on Object, so frmActive must expose each one called. The form is
    ''' placed at the top-left, its grid and form recordsets are opened, and filter and sort lists
    ''' are filled. Editing is then locked and navigation disabled before the buttons are enabled
    ''' for the current state.
    ''' </summary>
    Public Sub FormLoadEvent(ByVal frmActive As Object)
        frmActive.Top = 0
        frmActive.Left = 0
        frmActive.OpenRecordSet(strGrid)
        frmActive.OpenRecordSet(strForm)
        frmActive.PopulateFilterAndSortComboBox()
        frmActive.LockOperation(True)
        frmActive.SetNavigationButtonEnableStatus(False)
        frmActive.SetOperationalButtonEnableStatus(frmActive.GetFormState())
        frmActive.SetGroupBasedOperationButtonStatus()
    End Sub

    ''' <summary>
    ''' Returning True keeps the form open. UnloadMode 1 exits with the default False, and only the
    ''' Add or Edit state asks the user.
    ''' </summary>
    Public Function FormQueryUnloadEvent(ByVal frmActive As Object, ByVal UnloadMode As Integer) As Boolean
        If UnloadMode = 1 Then Exit Function
        If frmActive.GetFormState = strAdd Or frmActive.GetFormState = strEdit Then
            If MsgBox(frmActive.Caption & " form Mode is save. " & vbNewLine & "Press YES to continue and NO to stop", vbYesNo) = vbNo Then
                frmActive.SetFocus()

                Return True
            End If
        End If
        Return False
    End Function

    Public Sub AddOperation(ByVal frmActive As Object)
        ' The state is set before ClearOperation and the button update, so
        ' SetOperationalButtonEnableStatus sees the Add state.
        frmActive.SetFormState(strAdd)
        frmActive.SetNavigationButtonEnableStatus(False)
        frmActive.ClearOperation()
        frmActive.SetOperationalButtonEnableStatus(frmActive.GetFormState())
        frmActive.LockOperation(False)
        SelectTab(frmActive, "TabPage2")
        frmActive.AfterAddOperation()
    End Sub

    Public Sub SelectTab(ByVal frmActive As Form, ByVal strTab As String)
        Dim objctlControlsThis As Control
        ' Find searches nested containers, but sstMainTab is fetched with Controls.Item from the
        ' form's direct children only. If no TabPage matches strTab, the selection stays
        ' unchanged.
        For Each objctlControlsThis In frmActive.Controls.Find(strTab, True)
            If TypeOf objctlControlsThis Is TabPage And objctlControlsThis.Name = strTab Then
                CType(frmActive.Controls.Item("sstMainTab"), TabControl).SelectedTab = CType(objctlControlsThis, TabPage)
            End If
        Next

    End Sub

    Public Sub EditOperation(ByVal frmActive As Object)
        ' Editing needs the detail tab on screen and a non-empty city name.
        If Status(frmActive, "TabPage2") Then
            ' The Integer length converts to Boolean. For example, "Rome" gives 4 and so True,
            ' while an empty box gives 0 and shows the no-records message.
            If Length(frmActive, "txtCityName") Then
                frmActive.SetFormState(strEdit)
                frmActive.SetNavigationButtonEnableStatus(False)
                frmActive.SetOperationalButtonEnableStatus(frmActive.GetFormState())
                frmActive.LockOperation(False)
                frmActive.AfterEditOperation()
            Else
                MsgBox("There are no records", MsgBoxStyle.Information)
                Exit Sub
            End If
        Else
            MsgBox("Please select the record", MsgBoxStyle.Information)
            Exit Sub
        End If
    End Sub

    Public Function Status(ByVal frmActive As Form, ByVal strTab As String) As Boolean
        If CType(frmActive.Controls.Item("sstMainTab"), TabControl).SelectedTab.Name = strTab Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function Length(ByVal frmActive As Form, ByVal strText As String) As Integer
        ' The count always comes from txtCityName, which must be a direct child of the form for
        ' Controls.Item to find it.
        Return Len(frmActive.Controls.Item("txtCityName").Text)
    End Function
End Class
#End Region
