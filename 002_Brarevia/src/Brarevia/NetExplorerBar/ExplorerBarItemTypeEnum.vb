Namespace Brarevia.NetExplorerBar

    ''' <summary>
    ''' Represents explorer bar item type
    ''' </summary>
    Public Enum ExplorerBarItemTypeEnum
        ''' <summary>
        ''' Explicit values keep each member's number fixed when members are reordered.
        ''' </summary>
        Label = 0
        LinkLabel = 1
        CheckBox = 2
        RadioButton = 3
        Control = 4
        Separator = 5
    End Enum

End Namespace
