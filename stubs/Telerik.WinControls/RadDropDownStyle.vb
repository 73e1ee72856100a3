' Stand-in for Telerik UI for WinForms, which no registry serves here: only the drop-down style that the
' program sets on its combo boxes (Configurazioni.MyComboBox.DropDownStyle).
Public Enum RadDropDownStyle
    DropDown
    DropDownList
End Enum
