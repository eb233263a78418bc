' Converts between strings and Boolean, Date, Double, Integer and Single using the invariant
' culture. Files written and read by the track code therefore use the same decimal point and date
' layout on any machine. Each parser throws on text that does not parse. EncodeDateTime takes an
' explicit format string.
Imports System.Globalization

Module TypeConversion

    Function ParseBoolean(ByRef Value As String) As Boolean
        Return Boolean.Parse(Value)
    End Function

    Function ParseDateTime(ByRef Value As String) As Date
        ' A time ending in Z, as SaveTrack writes it, is returned converted to local time.
        Return Date.Parse(Value, CultureInfo.InvariantCulture)
    End Function

    Function ParseDouble(ByRef Value As String) As Double
        Return Double.Parse(Value, CultureInfo.InvariantCulture)
    End Function

    Function ParseInteger(ByRef Value As String) As Integer
        Return Integer.Parse(Value, CultureInfo.InvariantCulture)
    End Function

    Function ParseSingle(ByRef Value As String) As Single
        Return Single.Parse(Value, CultureInfo.InvariantCulture)
    End Function

    Function EncodeBoolean(ByRef Value As Boolean) As String
        Return Value.ToString(CultureInfo.InvariantCulture)
    End Function

    Function EncodeDateTime(ByRef Value As Date, ByRef Format As String) As String
        Return Value.ToString(Format, CultureInfo.InvariantCulture)
    End Function

    Function EncodeDouble(ByRef Value As Double) As String
        Return Value.ToString(CultureInfo.InvariantCulture)
    End Function

    Function EncodeInteger(ByRef Value As Integer) As String
        Return Value.ToString(CultureInfo.InvariantCulture)
    End Function

    Function EncodeSingle(ByRef Value As Single) As String
        Return Value.ToString(CultureInfo.InvariantCulture)
    End Function

End Module
