''' <summary>
''' Shows the wait cursor for the length of a Using block.
''' </summary>
Friend NotInheritable Class BusyScope
  Implements IDisposable

  Private ReadOnly _previous As Cursor

  Public Sub New()
    _previous = Cursor.Current
    Cursor.Current = Cursors.WaitCursor
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Cursor.Current = _previous
  End Sub
End Class
