Public Class frmRDMDicoveryType

    ''' <summary>
    ''' Returned by ShowDialog: 1 new, 2 update, 0 cancel. Starts at 0, so a fresh dialog closed
    ''' from its title bar reports cancel.
    ''' </summary>
    Private retType As Integer

    ''' <summary>
    ''' Name:           ShowDialog
    ''' INPUT:          owner - who called
    ''' OUTPUT:         is OK button pressed ? 1 - new discover
    '''                                      : 2 - update discover
    '''                                      : 0 - cancel
    ''' Rev. Date:      06.10.2009
    ''' </summary>
    Overloads Function ShowDialog(ByVal owner As Form) As Integer
        ' The base result is ignored because Close leaves it Cancel for every button.
        MyBase.ShowDialog(owner)
        Return retType
    End Function

    Private Sub btnNewDisc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewDisc.Click
        retType = 1
        Me.Close()
    End Sub

    Private Sub btnUpdateDisc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateDisc.Click
        retType = 2
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        retType = 0
        Me.Close()
    End Sub
End Class
