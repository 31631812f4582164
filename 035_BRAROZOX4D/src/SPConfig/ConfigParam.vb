' Models a tree of typed configuration parameters and the keyed collections that hold them. Each
' ConfigParam carries a key, a ParamType tag, a comment, an image name, a parent link and a child
' collection, and each subclass adds a typed Value or extra fields and sets its tag in its
' constructor. A collection can point to a shared flat list. Adding or removing through the
' collection mirrors the change into that list by key. Every param's child collection is built
' with the same shared list, so that list indexes params across the tree. Cloning runs as a chain:
' the most derived Clone creates the instance and copies its own fields, then each base Clone
' copies the rest, and ConfigParam.Clone recursively clones the children and rewires their parent
' links.
Imports System.Xml.Serialization

Namespace SPConfig


    ''' <summary>
    ''' A node of the parameter tree. For Equals its identity is the runtime type, the type tag,
    ''' key, image name, comment, parent key and the ordered keys of its children; no typed Value
    ''' ever takes part in the comparison.
    ''' </summary>
    Public Class ConfigParam
        ''' <summary>
        ''' The flat list that this param's Children collection mirrors into, also handed to clones.
        ''' Params created directly in a list from CreateSharedParamList receive Nothing here,
        ''' because that list's own field is Nothing, so their children mirror nowhere.
        ''' </summary>
        Protected _sharedParamList As ConfigParamCollection

        ''' <summary>
        ''' The tag mirrors the subclass and is set by each subclass constructor. No class in this
        ''' file sets pt_Group or pt_None except through the Type setter and the base constructor.
        ''' </summary>
        Public Enum ParamType
            pt_None = 0
            pt_Group = 1
            pt_Boolean = 2
            pt_String = 3
            pt_Integer = 4
            pt_Double = 5
            pt_StringList = 6
            pt_RegExp = 7
            pt_BitMask = 8
            pt_SF2Config = 9
        End Enum

        Protected m_Type As ParamType
        Protected m_Key As String
        Private m_Comment As String
        ''' <summary>
        ''' Set by Clone for copied children only; Add in ConfigParamCollection never sets it, so
        ''' callers that build a tree must assign it themselves to keep it consistent with Children.
        ''' </summary>
        Private m_Parent As ConfigParam
        Private m_Children As ConfigParamCollection
        Private m_ImageName As String

        ''' <summary>
        ''' Leaves every field at its default Nothing, including Children and the strings, unlike
        ''' the keyed constructor.
        ''' </summary>
        Friend Sub New()

        End Sub


        ''' <summary>
        ''' Strings start empty rather than Nothing, so the .Equals calls in Equals can run on them.
        ''' Subclass constructors run this first and then overwrite m_Type.
        ''' </summary>
        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            Me.Key = key
            _sharedParamList = sharedParamList
            m_Type = ParamType.pt_None
            m_Comment = String.Empty
            m_Parent = Nothing
            m_Children = New ConfigParamCollection(sharedParamList)
            m_ImageName = String.Empty
        End Sub

        ''' <summary>
        ''' An argument that is not a ConfigParam becomes Nothing in the cast and compares unequal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return Equals(TryCast(obj, ConfigParam))
        End Function

        Public Overloads Function Equals(ByVal obj As ConfigParam) As Boolean
            ' Runtime types must match, so a ConfigParamString and a ConfigParamRegExp with the
            ' same key are never equal, whatever their tags.
            If ((obj Is Nothing) OrElse Not Me.GetType().Equals(obj.GetType())) Then
                Return False
            Else
                If Not m_Type.Equals(obj.m_Type) Then
                    Return False
                End If
                If Not m_Key.Equals(obj.m_Key) Then
                    Return False
                End If
                If Not m_ImageName.Equals(obj.m_ImageName) Then
                    Return False
                End If
                If Not m_Comment.Equals(obj.m_Comment) Then
                    Return False
                End If
                ' And binds tighter than OrElse, so this reads as (a And b) OrElse (c And d) and
                ' is true exactly when one side has a parent and the other has none.
                If m_Parent Is Nothing And obj.m_Parent IsNot Nothing OrElse obj.m_Parent Is Nothing And m_Parent IsNot Nothing Then
                    Return False
                End If

                ' Past the previous test both parents are Nothing or both are set, so the Else
                ' branch can dereference both safely.
                If m_Parent Is Nothing And obj.m_Parent Is Nothing Then
                    'ok
                Else
                    ' Parents are compared by key only, not recursively, so equal params under
                    ' different parents that share a key still count as equal.
                    If m_Parent.Key <> obj.m_Parent.Key Then Return False
                End If

                ' Checking the counts first means SequenceEqual only runs on child lists of equal
                ' length.
                If Not m_Children.Count.Equals(obj.Children.Count) Then
                    Return False
                End If
                If m_Children.Count > 0 Then
                    ' SequenceEqual is order-sensitive and sees only keys. The same children in
                    ' another order make the params unequal, while children that differ only in
                    ' content are not detected.
                    If Not m_Children.Keys.SequenceEqual(obj.Children.Keys) Then
                        Return False
                    End If
                End If
                Return True
            End If
        End Function
        Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property

        Public Property Type() As ParamType
            Get
                Return m_Type
            End Get
            Set(ByVal value As ParamType)
                m_Type = value
            End Set
        End Property


        Public Property Comment() As String
            Get
                Return m_Comment
            End Get
            Set(ByVal value As String)
                m_Comment = value
            End Set
        End Property

        ''' <summary>
        ''' Kept out of XML serialization, so only the downward Children links are written and the
        ''' child-to-parent back-reference does not form a cycle.
        ''' </summary>
        <XmlIgnoreAttribute()> _
        Public Property Parent() As ConfigParam
            Get
                Return m_Parent
            End Get
            Set(ByVal value As ConfigParam)
                m_Parent = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing the collection keeps whatever shared list the new collection was created with;
        ''' this setter does not rebind it.
        ''' </summary>
        Public Property Children() As ConfigParamCollection
            Get
                Return m_Children
            End Get
            Set(ByVal value As ConfigParamCollection)
                m_Children = value
            End Set
        End Property

        Public Property ImageName() As String
            Get
                Return m_ImageName
            End Get
            Set(ByVal value As String)
                m_ImageName = value
            End Set
        End Property

        ''' <summary>
        ''' Subclass overrides pass their own instance in objectClone, so this body only fills in
        ''' the common fields. Example: cloning a ConfigParamBoolean with two children calls the
        ''' Boolean override, which creates the instance and copies Value, and then this method
        ''' copies type, comment and image name and clones both children.
        ''' </summary>
        Friend Overridable Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParam(m_Key, sharedParamList)
            End If


            objectClone.m_Type = m_Type
            objectClone.m_Comment = m_Comment
            objectClone.m_ImageName = m_ImageName
            If CopyChildren Then

                ' Each child goes through its own override, so subtypes are preserved.
                ' CopyChildren is passed down unchanged, and Children.Add mirrors each copied
                ' child into the shared list.
                For Each paramChild As ConfigParam In Children
                    Dim cchild As ConfigParam = paramChild.Clone(sharedParamList, CopyChildren, Nothing)
                    ' Only copied children get a parent link; the top-level clone's Parent stays
                    ' Nothing.
                    cchild.m_Parent = objectClone
                    objectClone.Children.Add(cchild)
                Next
            End If
            Return objectClone
        End Function
    End Class

    Public Class ConfigParamBoolean
        Inherits ConfigParam
        Private m_Value As Boolean

        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            ' Overwrites the pt_None set by the base constructor.
            Me.m_Type = ParamType.pt_Boolean
            m_Value = False
        End Sub

        Public Property Value() As Boolean
            Get
                Return m_Value
            End Get
            Set(ByVal value As Boolean)
                m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' Creates the instance when called directly, copies Value, then lets ConfigParam.Clone
        ''' copy the common fields and the children.
        ''' </summary>
        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamBoolean(m_Key, sharedParamList)
            End If
            With CType(objectClone, ConfigParamBoolean)
                .m_Value = m_Value
            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamString
        Inherits ConfigParam
        Private m_Value As String

        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            Me.m_Type = ParamType.pt_String
            m_Value = String.Empty
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' Also reached from the StringList, RegExp and SF2Config overrides with objectClone
        ''' already set, so this is where their string Value gets copied.
        ''' </summary>
        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamString(m_Key, sharedParamList)
            End If
            With CType(objectClone, ConfigParamString)
                .m_Value = m_Value
            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamInteger
        Inherits ConfigParam
        Private m_Value As Integer

        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            Me.m_Type = ParamType.pt_Integer
            m_Value = 0
        End Sub

        Public Property Value() As Integer
            Get
                Return m_Value
            End Get
            Set(ByVal value As Integer)
                m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' Also reached from ConfigParamBitMask.Clone, which relies on it to copy the integer
        ''' Value.
        ''' </summary>
        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamInteger(m_Key, sharedParamList)
            End If
            With CType(objectClone, ConfigParamInteger)
                .m_Value = m_Value
            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamDouble
        Inherits ConfigParam
        Private m_Value As Double

        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            Me.m_Type = ParamType.pt_Double
            m_Value = 0.0
        End Sub

        Public Property Value() As Double
            Get
                Return m_Value
            End Get
            Set(ByVal value As Double)
                m_Value = value
            End Set
        End Property

        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamDouble(m_Key, sharedParamList)
            End If
            With CType(objectClone, ConfigParamDouble)
                .m_Value = m_Value
            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamStringList
        Inherits ConfigParamString
        Private m_ListDelimiter As String

        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            ' The tag is overwritten twice along the constructor chain: pt_None in ConfigParam,
            ' then pt_String, and finally pt_StringList here.
            Me.m_Type = ParamType.pt_StringList
            m_ListDelimiter = String.Empty
        End Sub

        Public Property ListDelimiter() As String
            Get
                Return m_ListDelimiter
            End Get
            Set(ByVal value As String)
                m_ListDelimiter = value
            End Set
        End Property


        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamStringList(m_Key, sharedParamList)
            End If

            With CType(objectClone, ConfigParamStringList)
                .m_ListDelimiter = m_ListDelimiter
            End With

            ' The chain continues: ConfigParamString.Clone copies Value, then ConfigParam.Clone
            ' copies the common fields and children.
            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamRegExp
        Inherits ConfigParamString


        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            Me.m_Type = ParamType.pt_RegExp
        End Sub

        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamRegExp(m_Key, sharedParamList)
            End If

            ' This type adds no fields, so there is nothing to copy here; Value is copied by
            ' ConfigParamString.Clone.
            With CType(objectClone, ConfigParamRegExp)
            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamBitMask
        Inherits ConfigParamInteger
        ''' <summary>
        ''' Stored and cloned only; nothing in this file limits Value to this many bits.
        ''' </summary>
        Private m_BitCount As Integer

        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            Me.m_Type = ParamType.pt_BitMask
            m_BitCount = 0
        End Sub

        Public Property BitCount() As Integer
            Get
                Return m_BitCount
            End Get
            Set(ByVal value As Integer)
                m_BitCount = value
            End Set
        End Property

        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamBitMask(m_Key, sharedParamList)
            End If
            With CType(objectClone, ConfigParamBitMask)
                .m_BitCount = m_BitCount
            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class

    Public Class ConfigParamSF2Config
        Inherits ConfigParamString
        Friend Sub New(ByVal key As String, ByVal sharedParamList As ConfigParamCollection)
            MyBase.New(key, sharedParamList)
            Me.m_Type = ParamType.pt_SF2Config
        End Sub

        Friend Overrides Function Clone(ByVal sharedParamList As ConfigParamCollection, Optional ByVal CopyChildren As Boolean = True, Optional ByVal objectClone As ConfigParam = Nothing) As ConfigParam
            If objectClone Is Nothing Then
                'creates new instance of the actual type.
                objectClone = New ConfigParamSF2Config(m_Key, sharedParamList)
            End If
            With CType(objectClone, ConfigParamSF2Config)

            End With

            Return MyBase.Clone(sharedParamList, CopyChildren, objectClone)
        End Function
    End Class


    ''' <summary>
    ''' Keyed by each param's Key. When _sharedParamList is set, every add and remove is repeated on
    ''' that list, the shared list first and then this collection.
    ''' </summary>
    Public Class ConfigParamCollection
        Inherits SPCore.KeyedCollectionEx(Of String, ConfigParam)
        Protected _sharedParamList As ConfigParamCollection

        ''' <summary>
        ''' Private, so a list with no shared list behind it can only come from
        ''' CreateSharedParamList.
        ''' </summary>
        Private Sub New()
            _sharedParamList = Nothing
        End Sub


        ''' <summary>
        ''' Produces the root flat list. Its own _sharedParamList is Nothing, so additions made to
        ''' it propagate no further.
        ''' </summary>
        Public Shared Function CreateSharedParamList() As ConfigParamCollection
            Return New ConfigParamCollection
        End Function

        ''' <summary>
        ''' Each Create method builds the param with this collection's shared list and adds it
        ''' through the shadowing Add, so the new param is registered both here and in the shared
        ''' list.
        ''' </summary>
        Public Function CreateConfigParam(ByVal key As String) As ConfigParam
            Dim p As New ConfigParam(key, _sharedParamList)
            Add(p)
            Return p
        End Function


        Public Function CreateConfigParamString(ByVal key As String) As ConfigParamString
            Dim p As New ConfigParamString(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamBoolean(ByVal key As String) As ConfigParamBoolean
            Dim p As New ConfigParamBoolean(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamInteger(ByVal key As String) As ConfigParamInteger
            Dim p As New ConfigParamInteger(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamDouble(ByVal key As String) As ConfigParamDouble
            Dim p As New ConfigParamDouble(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamStringList(ByVal key As String) As ConfigParamStringList
            Dim p As New ConfigParamStringList(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamRegExp(ByVal key As String) As ConfigParamRegExp
            Dim p As New ConfigParamRegExp(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        ''' <summary>
        ''' Copies Key, Value, Comment and ImageName from the string param into a new RegExp param.
        ''' Children and Parent are not copied, and the source param is not removed from any
        ''' collection.
        ''' </summary>
        Public Function CreateConfigParamRegExp(ByVal paramString As ConfigParamString) As ConfigParamRegExp
            Dim p As New ConfigParamRegExp(paramString.Key, _sharedParamList)
            p.Value = paramString.Value
            p.Comment = paramString.Comment
            p.ImageName = paramString.ImageName
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamBitMask(ByVal key As String) As ConfigParamBitMask
            Dim p As New ConfigParamBitMask(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Function CreateConfigParamSF2Config(ByVal key As String) As ConfigParamSF2Config
            Dim p As New ConfigParamSF2Config(key, _sharedParamList)
            Add(p)
            Return p
        End Function

        Public Sub New(ByVal sharedParamList As ConfigParamCollection)
            _sharedParamList = Nothing
            _sharedParamList = sharedParamList
        End Sub

        ''' <summary>
        ''' Example: cloning a param with two children into a collection backed by shared list S
        ''' adds both child copies to S during Clone. The top copy is then added to S and to this
        ''' collection, so S gains three entries.
        ''' </summary>
        Public Function AddClone(ByVal param As ConfigParam, Optional ByVal CopyChildren As Boolean = True) As ConfigParam
            Dim cobject As ConfigParam = param.Clone(_sharedParamList, CopyChildren, Nothing)
            If _sharedParamList IsNot Nothing Then
                _sharedParamList.Add(cobject)
            End If
            MyBase.Add(cobject)
            Return cobject
        End Function

        ''' <summary>
        ''' Shadows rather than overrides, so a call made through a base-class reference bypasses
        ''' the mirroring into the shared list.
        ''' </summary>
        Public Shadows Sub Add(ByVal param As ConfigParam)
            If _sharedParamList IsNot Nothing Then
                _sharedParamList.Add(param)
            End If
            MyBase.Add(param)
        End Sub

        ''' <summary>
        ''' Goes through this class's RemoveAt so each removal also reaches the shared list. Walking
        ''' from the last index down keeps the remaining indexes valid as items shift.
        ''' </summary>
        Public Shadows Sub Clear()
            For i As Integer = Count - 1 To 0 Step -1
                RemoveAt(i)
            Next
        End Sub

        ''' <summary>
        ''' Checks Contains first, so a missing key returns Nothing instead of going through the
        ''' indexer.
        ''' </summary>
        Public Function FirstOrDefault(ByVal key As String) As ConfigParam
            If Contains(key) Then
                Return Me(key)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Only the item's own key is removed from the shared list; entries for its descendants are
        ''' left as they are.
        ''' </summary>
        Public Overloads Sub Remove(ByVal param As ConfigParam)
            If _sharedParamList IsNot Nothing Then
                _sharedParamList.Remove(param.Key)
            End If
            MyBase.Remove(param)
        End Sub

        Public Overloads Sub Remove(ByVal key As String)
            If _sharedParamList IsNot Nothing Then
                _sharedParamList.Remove(key)
            End If
            MyBase.Remove(key)
        End Sub

        Public Overloads Sub RemoveAt(ByVal index As Integer)
            ' The item is read before removal because its key is needed for the shared list.
            Dim paramToDelete As ConfigParam = Me(index)
            If _sharedParamList IsNot Nothing Then
                _sharedParamList.Remove(paramToDelete.Key)
            End If
            MyBase.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' The key is taken when the item is inserted; setting Key on a param that is already in
        ''' the collection does not re-key it.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal value As ConfigParam) As String
            Return value.Key
        End Function


        ''' <summary>
        ''' Permet de changer la clef d'un item. ATTENTION A UTILISE SI YA UNE AUTRE SOLUTION, CAR ON PERD CETTE CLE DANS LA HASHTABLE !
        ''' </summary>
        Public Overloads Sub UpdateItemKey(ByVal value As ConfigParam, ByVal key As String)
            ' Changes only this collection's lookup key; the param's Key property and the shared
            ' list are not touched by this method.
            ChangeItemKey(value, key)
        End Sub

    End Class
End Namespace
