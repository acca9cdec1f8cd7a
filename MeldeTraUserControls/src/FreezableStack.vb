' Very small class to allow freezing of a stack
Public Class FreezableStack(Of T)
    Inherits System.Collections.Generic.Stack(Of T)

#Region "Members"
    Dim mTempStack As New Stack(Of T)
#End Region

    ''' <summary>
    ''' Moves the items from the source stack into a temporary stack.
    ''' </summary>
    Public Sub Freeze()
        ' Anything still held from an earlier Freeze is discarded here.
        Me.mTempStack.Clear()
        While Me.Count > 0
            ' Popping into a second stack reverses the order, so pushes 1,2,3 leave 1 on top of
            ' the temp stack. After this, Count is 0.
            mTempStack.Push(Me.Pop())
        End While
    End Sub

    ''' <summary>
    ''' Moves the items from the temporary stack into the source stack.
    ''' </summary>
    Public Sub Unfreeze()
        ' Items pushed while frozen are dropped. Popping back reverses the order again, which
        ' restores 3 on top.
        Me.Clear()
        While Me.mTempStack.Count > 0
            Me.Push(mTempStack.Pop())
        End While
    End Sub

End Class
