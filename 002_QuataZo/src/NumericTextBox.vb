Option Strict On
Option Explicit On

''' <summary>
''' A TextBox for a number. Its text is read and written with the invariant culture, so "1.5"
''' means the same everywhere; a text that is not a number reads as 0.
''' </summary>
Public Class NumericTextBox
    Inherits TextBox

    Friend Property NumericValue As Single
        Get
            Dim v As Single
            Single.TryParse(Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v)
            Return v
        End Get
        Set(value As Single)
            Text = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Friend Property NumericValueInteger As Integer
        Get
            Return CInt(NumericValue)
        End Get
        Set(value As Integer)
            Text = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

End Class
