Namespace DataObjects

    ''' <summary>
    ''' For each label address, the addresses of the instructions that branch, jump or call there.
    ''' </summary>
    Public Class LabelLookup
        Inherits Dictionary(Of Integer, List(Of Integer))

        Public Sub AddLabel(ByVal Target As Integer, ByVal From As Integer)
            If Not Me.ContainsKey(Target) Then
                Me.Add(Target, New List(Of Integer))
            End If
            Me(Target).Add(From)
        End Sub

    End Class

End Namespace
