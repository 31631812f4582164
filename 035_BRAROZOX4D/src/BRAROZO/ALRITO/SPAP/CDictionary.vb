' Wraps the generic Dictionary so that keys and values are read as copied arrays, the default
' indexer reports whether a key is present, and let_Item inserts or replaces a value. Members that
' hide base members of the same name apply only when the object is used through this type. Through
' a base Dictionary reference, the base members run instead. Most failures are rethrown as
' ApplicationException with the original kept as the inner exception.
Imports BRAROZO.X4D
Namespace Global.BRAROZO.ALRITO.SPAP
  Friend Class CDictionary(Of KEYTYPE, VALUETYPE)
    Inherits System.Collections.Generic.Dictionary(Of KEYTYPE, VALUETYPE)

    ''' <summary>
    ''' Construction does no work of its own, so the base Dictionary starts empty with the default
    ''' comparer.
    ''' </summary>
    Public Sub New()
      Try
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Sub

    Public ReadOnly Property Keys As KEYTYPE()
      Get
        Try
          ' The upper bound is Count - 1, so three keys give slots 0 to 2, and an empty dictionary
          ' gives an empty array rather than Nothing. The array is a snapshot that later changes
          ' do not affect.
          Dim Items(MyBase.Keys.Count - 1) As KEYTYPE
          MyBase.Keys.CopyTo(Items, 0)
          Return Items
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
    End Property

    Public ReadOnly Property Items As VALUETYPE()
      Get
        Try
          ' Built like Keys and in the same enumeration order, so Items(i) belongs to Keys(i)
          ' while the dictionary is unchanged.
          Dim ItemArray(MyBase.Values.Count - 1) As VALUETYPE
          MyBase.Values.CopyTo(ItemArray, 0)
          Return ItemArray
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
    End Property

    'Returns true/false, if the key is present in the collection.
    Default Public ReadOnly Property Exists(ByVal key As KEYTYPE) As Boolean
      Get
        Try
          ' As the default property, c(key) yields a Boolean rather than the stored value. A key
          ' of Nothing makes ContainsKey throw, and that surfaces wrapped in ApplicationException.
          Return MyBase.ContainsKey(key)
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
    End Property

    Public Shadows Property Item(ByVal key As KEYTYPE) As VALUETYPE
      Get
        Try
          ' A missing key raises KeyNotFoundException from the base indexer, which is rethrown as
          ' ApplicationException.
          Return MyBase.Item(key)
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
      Set(ByVal Value As VALUETYPE)
        ' This runs before the Try block, so its exceptions reach the caller unwrapped. The base
        ' setter adds an absent key and replaces the value of a present one.
        MyBase.Item(key) = Value
        Try
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Set
    End Property

    Public Sub let_Item(ByVal key As KEYTYPE, ByVal Value As VALUETYPE)
      Try
        ' Checking first sends an existing key to the setter instead of Add, which throws on
        ' duplicates. Exceptions from either branch are wrapped below.
        If Exists(key) Then
          Item(key) = Value
        Else
          Add(key, Value)
        End If
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Sub

    Public Shadows Sub Add(ByVal key As KEYTYPE, ByVal Item As VALUETYPE)
      ' A duplicate key throws ArgumentException outside the Try, so it arrives unwrapped unless
      ' the call came through let_Item.
      MyBase.Add(key, Item)
      Try
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Sub

    Public Shadows Sub Remove(ByVal key As KEYTYPE)
      ' The Boolean result of the base Remove is discarded, so removing an absent key does nothing
      ' and reports nothing.
      MyBase.Remove(key)
      Try
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Sub

    Public Sub RemoveAll()
      MyBase.Clear()
      Try
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Sub

    Public ReadOnly Property Values As VALUETYPE()
      Get
        Try
          ' Gives the same contents as Items, and each call allocates a new array.
          Dim Items(MyBase.Values.Count - 1) As VALUETYPE
          MyBase.Values.CopyTo(Items, 0)
          Return Items
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
    End Property
  End Class
End Namespace
