''' <summary>
''' Layout of an option list: all options in one row, wrapped by NumCol, or one row each.
''' </summary>
Public Enum OptionMode
    Horizontal
    Vertical
End Enum
