''' <summary>
''' Describes a movable row cursor with values read as strings, per-column type and name lookup, and
''' export to files or one text line.
''' </summary>
Public Interface IRecordSetBase
    ''' <summary>
    ''' VB picks the default indexer by argument type: an Integer selects by position, a String by
    ''' field name.
    ''' </summary>
    ReadOnly Default Property Item(Index As Integer) As String
    ReadOnly Default Property Item(FieldName As String) As String
    ReadOnly Property EOF() As Boolean
    ''' <summary>
    ''' Each move reports its outcome as a Boolean, apart from the EOF property.
    ''' </summary>
    Function MoveNext() As Boolean
    Function MovePrevious() As Boolean
    Function MoveLast() As Boolean
    Function MoveFirst() As Boolean
    ReadOnly Property FieldCount As Integer
    ReadOnly Property DataType(Index As Integer) As FitsDataType
    ReadOnly Property IndexOf(psFieldName As String) As Integer
    ReadOnly Property IsNull As Boolean
    Function WriteToFile(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean
    ''' <summary>
    ''' Same export as the overload above, with the text encoding given explicitly. By default it
    ''' quotes fields and separates them with a comma.
    ''' </summary>
    Function WriteToFile(ByVal psFileName As String, pEncoding As System.Text.Encoding, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean
    ''' <summary>
    ''' Formats only the current row, with the same quoting and separator defaults as WriteToFile.
    ''' </summary>
    Function WriteToLine(Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As String
    Function WriteToCSV(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False) As Boolean

End Interface
