' Pairs an integer ID with a bitmap in a value type that is visible only inside this assembly.
Namespace EVRAFEN.Controls
    Friend Structure ImageItem
        Dim ID As Integer
        Dim Image As Bitmap
    End Structure
End Namespace
