' Lists four date-time picker formats; the brackets let the keywords Long and Short serve as
' member names.
Namespace DateTimePickerControl
    Public Enum DateTimePickerFormat
        [Long]
        [Short]
        ShortDate
        ddMMyyyy
    End Enum
End Namespace
