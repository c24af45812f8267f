Namespace DateTimePickerControl
    ''' <summary>
    ''' Windows Forms' own date picker, shown in one of this library's formats.
    ''' </summary>
    Public Class DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        ''' <summary>
        ''' Keeps the library's value, because the base Format can only hold Custom for ddMMyyyy and
        ''' the getter must return the value that was set.
        ''' </summary>
        Private mFormat As DateTimePickerFormat

        ''' <summary>
        ''' Shadows hides the base Format, so code holding a base-class reference still reaches the
        ''' base property.
        ''' </summary>
        Public Shadows Property Format() As DateTimePickerFormat
            Get
                Return mFormat
            End Get
            Set(ByVal Value As DateTimePickerFormat)
                mFormat = Value
                Select Case Value
                    Case DateTimePickerFormat.Long
                        MyBase.Format = Windows.Forms.DateTimePickerFormat.Long
                    Case DateTimePickerFormat.ddMMyyyy
                        MyBase.CustomFormat = "dd/MM/yyyy"
                        MyBase.Format = Windows.Forms.DateTimePickerFormat.Custom
                    ' Any other value, Short included, maps to Short.
                    Case Else
                        MyBase.Format = Windows.Forms.DateTimePickerFormat.Short
                End Select
            End Set
        End Property
    End Class
End Namespace
