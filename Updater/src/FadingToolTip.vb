''' <summary>
''' A tooltip with a one-second initial delay, half-second reshow delay, fading and a WhiteSmoke
''' background. It also holds a maximum length and count (256 and 4 by default), which it only
''' stores and returns without checking their values.
''' </summary>
Friend NotInheritable Class FadingToolTip
  Inherits System.Windows.Forms.ToolTip

  Private _maxLength As Integer = 256
  Private _maxCount As Integer = 4

  Public Sub New(Optional ByVal maxLength As Integer = 256, Optional ByVal maxCount As Integer = 4)
    With Me
      .InitialDelay = 1000
      .ReshowDelay = 500
      .UseFading = True
    End With

    _maxLength = maxLength
    _maxCount = maxCount
    Me.BackColor = Color.WhiteSmoke
  End Sub

  Public Function GetMaxLength() As Integer
    Return _maxLength
  End Function

  Public Sub SetMaxLength(ByVal value As Integer)
    _maxLength = value
  End Sub

  Public Function GetMaxCount() As Integer
    Return _maxCount
  End Function

  Public Sub SetMaxCount(ByVal value As Integer)
    _maxCount = value
  End Sub
End Class
