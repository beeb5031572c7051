''' <summary>
''' Keeps a message box shown inside its Using block with the owner form: the owner is brought to
''' the front before the box opens and gets the focus back when the block ends.
''' </summary>
Public Class Class_MsgBox
    Implements IDisposable

    Private ReadOnly _Owner As Form

    Public Sub New(ByVal owner As Form)
        _Owner = owner
        If (_Owner IsNot Nothing) AndAlso _Owner.Visible Then
            _Owner.Activate()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If (_Owner IsNot Nothing) AndAlso _Owner.Visible AndAlso Not _Owner.IsDisposed Then
            _Owner.Activate()
        End If
    End Sub

End Class
