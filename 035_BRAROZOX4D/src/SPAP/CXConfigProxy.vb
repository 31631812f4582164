Namespace SPAP
''' <summary>
''' Klasse zum Speichern von Werten in der XCONFIG in einem <see cref="System.Collections.Generic.Dictionary">Dictionary</see>
''' </summary>
''' <remarks>KeyType ist im Moment NUR ein 1 zeichen Buchstabe => zu erweitern</remarks>
Friend Class CXConfigProxy
    ''' <summary>
    ''' Keys are unique and compared case-sensitively; each key holds exactly one item, whatever its
    ''' KeyType.
    ''' </summary>
    Private Items As New Dictionary(Of String, CXConfigProxyItem)
    Private Node As CXConfigProxyItem
    Private Class CXConfigProxyItem
        Public KeyType As String
        Public Key, Value, Target, COMMENT, TARGETSYSTEM As String
        Public Sub New(ByVal sKey As String, ByVal sKeyType As String, ByVal sValue As String)
            Key = sKey
            KeyType = sKeyType
            Value = sValue
        End Sub
    End Class
    ''' <summary>
    ''' Gibt den Wert des ersten Eintrags mit <paramref name="Key" /> aus
    ''' </summary>
    ''' <param name="Key">Zu suchender Key</param>
    ''' <param name="KeyType">Soll mit den "KeyType" übereinstimmen, ansonsten wird BEWUSST(!) keiner geliefert</param>
    ''' <param name="InDefaultExValue">Es wird hier der "Ex"; der "Value" und "Default" übergeben und geliefert</param>
    ''' <returns><c>True</c>, wenn erfolgreich gefunden, sonst <c>False</c></returns>
    ''' <remarks>In dieser Form kann ein Bug auftreten (nicht übereinstimmender KeyType), auch leere Wert 
    ''' für "InDefaultExValue" müssen immer explizit übergeben werden.</remarks>
    Public Function ReturnKeyValue(ByVal Key As String, ByVal KeyType As String, ByRef InDefaultExValue As String) As Boolean
        ' A hit needs both the key and the KeyType to match. On any miss the ByRef value is left
        ' untouched, so the caller's default comes back unchanged.
        If Items.ContainsKey(Key) Then
            Node = Items(Key)
            If KeyType = Node.KeyType Then
                InDefaultExValue = Node.Value
                Node = Nothing
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' ???Not Used(?)
    ''' </summary>
    ''' <param name="Key">Der zu setzende Key (einmalig)</param>
    ''' <param name="KeyType">KeyType</param>
    ''' <param name="InValue">Same Structure, just a string value as used in ReturnKeyValue</param>
    ''' <returns><c>True</c>, wenn hinzugefügt, <c>False</c>, wenn der Key schon vorhanden ist</returns>
    ''' <remarks>Im Gegensatz zu ReturnKeyValue kann die Funktion nicht auf "assignment of Node in If" optimiert werden,
    ''' da mit "Add" ein Node hinzugefügt wird, und nicht explizit zugewiesen wird</remarks>
    Public Function SetKeyValue(ByVal Key As String, ByVal KeyType As String, ByVal InValue As String) As Boolean
        ' An existing key is never overwritten, so the first value stored for a key stays in
        ' place.
        If Items.ContainsKey(Key) Then
            Return False
        Else
            Items.Add(Key, New CXConfigProxyItem(Key, KeyType, InValue))
            Return True
        End If
    End Function
    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' ???Not Used
    ''' </summary>
    ''' <remarks>This just clear the proxy</remarks>
    Public Sub ClearAll()
        Items.Clear()
    End Sub
End Class
End Namespace
