''' <summary>
''' Lists a check box's three visible states plus None, which sits outside them.
''' </summary>
Public Enum CheckBoxState
    None
    Unchecked
    Checked
    Indeterminate
End Enum
