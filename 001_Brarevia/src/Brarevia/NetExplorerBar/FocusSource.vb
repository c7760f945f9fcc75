Namespace Brarevia.NetExplorerBar
''' <summary>
''' Where the bar's focus came from: Keyboard when it came with Tab or a navigation key, otherwise
''' None.
''' </summary>
Friend Enum FocusSource
  None
  Keyboard
End Enum
End Namespace
