''' <summary>
''' Parameter names (without "@") and their values for a stored procedure call. The callers walk
''' it with For Each … As DictionaryEntry and match each key against the procedure's parameters.
''' </summary>
Public Class cls_DBDictionary
    Inherits Hashtable

    Public Sub New(ByVal TheCapacity As Integer)
        MyBase.New(TheCapacity)
    End Sub

    ''' <summary>
    ''' One parameter without a value: it is sent as NULL.
    ''' </summary>
    Public Sub New(ByVal TheKey As String)
        MyBase.New(1)
        Add(TheKey, DBNull.Value)
    End Sub

    Public Sub New(ByVal TheKey As String, ByVal TheValue As Object)
        MyBase.New(1)
        Add(TheKey, TheValue)
    End Sub
End Class
