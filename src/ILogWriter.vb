''' <summary>
''' Declares a log sink that can be cleared and written line by line, each line with a style, an
''' optional position, an overwrite flag and a fixed-width font choice.
''' </summary>
Public Interface ILogWriter
    Sub Clear()
    Enum LineStyle As Integer
        Title
        Message
        Description
        Proggress
        Err
    End Enum

    Function WriteLine( _
        Optional ByVal Text As String = "", _
        Optional ByVal Style As LineStyle = LineStyle.Description, _
        Optional ByVal Position As Integer = -1, _
        Optional ByVal Overwrite As Boolean = False, _
        Optional ByVal FixedSizeFont As Boolean = False _
    ) As Integer
End Interface
