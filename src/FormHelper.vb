Friend Module FormHelper


    ''' <summary>
    ''' Switches off compatible text rendering for all labels and buttons of a form (to update at application start)
    ''' </summary>
    ''' <param name="baseform">form where to set text rendering (pass i.e. 'me ' or 'dialog.activeform')</param>
    Public Sub setCompatibleTextRendering(ByVal baseform As Windows.Forms.Form)

        ' Exceptions are swallowed here, so any controls that were already processed keep the
        ' change.
        Try
            Dim ctrlList As New List(Of System.Windows.Forms.Control)
            'Labeltext:
            'ctrlList wird in der Methode aufgelistet
            For Each lbx As Windows.Forms.Label In FindControlRecursive(ctrlList, baseform, GetType(Windows.Forms.Label))
                lbx.UseCompatibleTextRendering = False
            Next
            ' The list is shared between both searches. Without clearing it, the labels would
            ' reach the Button cast and throw, and no button would be updated.
            ctrlList.Clear()
            For Each btn As Windows.Forms.Button In FindControlRecursive(ctrlList, baseform, GetType(Windows.Forms.Button))
                btn.UseCompatibleTextRendering = False
            Next
        Catch ex As Exception
        End Try
    End Sub
    Private Function FindControlRecursive(ByVal list As List(Of Control), ByVal parent As Control, ByVal ctrlType As System.Type) As List(Of Control)
        If parent Is Nothing Then Return list
        ' This is an exact type match, so controls derived from Label or Button are not collected.
        If parent.GetType Is ctrlType Then
            list.Add(parent)
        End If
        For Each ctrl As Control In parent.Controls
            'rekursives Aufrufen
            FindControlRecursive(list, ctrl, ctrlType)
        Next
        Return list
    End Function
End Module
