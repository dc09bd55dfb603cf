''' <summary>
''' A class used to pass an invalid text, e.g. a key that is prohibited to type
''' </summary>
Public Class InvalidKeyEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Starts as an empty string, so ProposedText is never Nothing unless a caller sets Nothing
    ''' explicitly.
    ''' </summary>
    Private _proposedText As String = ""

    Public Property ProposedText() As String
        Set(ByVal value As String)
            _proposedText = value
        End Set
        Get
            Return _proposedText
        End Get
    End Property

    ''' <summary>
    ''' The text is stored through the property, so any later setter logic also applies to
    ''' construction.
    ''' </summary>
    Public Sub New(ByVal invalidKeyText As String)
        ProposedText = invalidKeyText
    End Sub

End Class

''' <summary>
''' A class used to pass a value and its converted value and the range
''' </summary>
Public Class OutOfRangeConvertedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Both nullable fields start at 0, not Nothing, so they read as 0 until set; the constructor
    ''' overwrites both, possibly with Nothing.
    ''' </summary>
    Private _outOfRangeValue As Nullable(Of Decimal) = 0
    Private _convertedValue As Nullable(Of Decimal) = 0
    ''' <summary>
    ''' Assigning Nothing to a Decimal gives 0D, so both bounds default to zero.
    ''' </summary>
    Private _minimum As Decimal = Nothing
    Private _maximum As Decimal = Nothing

    Public Property OutOfRangeValue() As Nullable(Of Decimal)
        Set(ByVal value As Nullable(Of Decimal))
            _outOfRangeValue = value
        End Set
        Get
            Return _outOfRangeValue
        End Get
    End Property
    Public Property ConvertedValue() As Nullable(Of Decimal)
        Set(ByVal value As Nullable(Of Decimal))
            _convertedValue = value
        End Set
        Get
            Return _convertedValue
        End Get
    End Property
    Public Property Minimum() As Decimal
        Set(ByVal value As Decimal)
            _minimum = value
        End Set
        Get
            Return _minimum
        End Get
    End Property
    Public Property Maximum() As Decimal
        Set(ByVal value As Decimal)
            _maximum = value
        End Set
        Get
            Return _maximum
        End Get
    End Property

    ''' <summary>
    ''' Values are stored as given, with no check that Minimum is at most Maximum or that
    ''' InvalidValue lies outside that range.
    ''' </summary>
    Public Sub New(ByVal InvalidValue As Nullable(Of Decimal), ByVal ValidValue As Nullable(Of Decimal), ByVal MinimumValue As Decimal, ByVal MaximumValue As Decimal)
        OutOfRangeValue = InvalidValue
        ConvertedValue = ValidValue
        Minimum = MinimumValue
        Maximum = MaximumValue
    End Sub
End Class

''' <summary>
''' Same shape as InvalidKeyEventArgs: carries the rejected text, defaulting to an empty string.
''' </summary>
Public Class InvalidPasteEventArgs
    Inherits System.EventArgs
    Private _proposedText As String = ""
    Public Property ProposedText() As String
        Get
            Return _proposedText
        End Get
        Set(ByVal value As String)
            _proposedText = value
        End Set
    End Property

    Public Sub New(ByVal invalidPasteText As String)
        ProposedText = invalidPasteText
    End Sub
End Class
