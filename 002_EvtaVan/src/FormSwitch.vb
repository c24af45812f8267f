' Bundles the display settings for one switchable form: its label and status bar look and whether
' the keyboard shows.
Imports System.Drawing

Friend Structure FormSwitch
    Public Index As Integer
    Public FormName As String
    Public StatusBarText As String
    Public FormLabelText As String
    Public FormLabelBackColor As Color
    Public FormLabelForeColor As Color
    Public ShowKeyBoard As Boolean
End Structure
