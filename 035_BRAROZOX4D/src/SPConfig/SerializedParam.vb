' Models one configuration parameter as a set of fields that round-trip through a DGraph row node.
' ReadValuesFromRow walks the row's children and hands each one to GetValueFromNode, which maps
' the child's Type tag onto a field. WriteValuesToRow creates one child per field. Subclasses
' extend both directions by overriding GetValueFromNode and WriteValuesToRow: each handles its own
' extra tag and leaves the rest to the base. Children holds a semicolon-separated list that
' CreateChildrenHashSet turns into a set.
Imports Zendelor.LibDGraph2

Namespace SPConfig

    Public Class SerializedParam
        Private m_Parent As String
        Private m_Key As String
        Private m_Value As String
        Private m_Type As String
        Private m_Comment As String
        ''' <summary>
        ''' A new instance counts as a root group until a row or an Assign call sets otherwise.
        ''' </summary>
        Private m_isRootGroup As Boolean = True
        Private m_Children As String
        Private m_SubType As String
        Private m_ImageName As String
        ''' <summary>
        ''' Every string field starts as String.Empty, so Equals can call .Equals on the compared
        ''' fields without checking for Nothing, as long as no setter is given Nothing.
        ''' </summary>
        Public Sub New()
            m_Children = String.Empty
            m_Key = String.Empty
            m_Value = String.Empty
            m_Type = String.Empty
            m_Comment = String.Empty
            m_SubType = String.Empty
            m_ImageName = String.Empty
            m_Parent = String.Empty
        End Sub

        ''' <summary>
        ''' This copy constructor does not run the default constructor, and Assign does not copy
        ''' Parent, so Parent stays Nothing here rather than String.Empty.
        ''' </summary>
        Public Sub New(ByVal obj As SerializedParam)
            Assign(obj)
        End Sub

        ''' <summary>
        ''' Copies every field except Parent from obj, and obj must not be Nothing.
        ''' </summary>
        Public Sub Assign(ByVal obj As SerializedParam)
            m_Key = obj.m_Key
            m_Value = obj.m_Value
            m_Type = obj.m_Type
            m_Comment = obj.m_Comment
            m_Children = obj.m_Children
            m_SubType = obj.m_SubType
            m_ImageName = obj.m_ImageName
            m_isRootGroup = obj.m_isRootGroup
        End Sub

        ''' <summary>
        ''' A value that is not a SerializedParam becomes Nothing through TryCast, so the typed
        ''' overload returns False for it.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return Equals(TryCast(obj, SerializedParam))
        End Function

        Public Overloads Function Equals(ByVal obj As SerializedParam) As Boolean
            ' Both objects must have exactly the same runtime type, so a SerializedParamBitMask
            ' never equals a plain SerializedParam. Parent, Children and subclass fields such as
            ' BitCount play no part in the comparison.
            If IsNothing(obj) OrElse Not Me.GetType().Equals(obj.GetType()) Then Return False
            ' String.Equals(String) compares ordinally and is case-sensitive.
            If Not m_Key.Equals(obj.m_Key) Then Return False
            If Not m_Value.Equals(obj.m_Value) Then Return False
            If Not m_Type.Equals(obj.m_Type) Then Return False
            If Not m_Comment.Equals(obj.m_Comment) Then Return False
            If Not m_SubType.Equals(obj.m_SubType) Then Return False
            If Not m_ImageName.Equals(obj.m_ImageName) Then Return False
            If Not m_isRootGroup.Equals(obj.m_isRootGroup) Then Return False
            Return True
        End Function
        Public Function CreateChildrenHashSet() As HashSet(Of String)
            ' For example, Children = "a;;b;a" gives {"a", "b"}: the empty entry is dropped and
            ' the duplicate collapses. Spaces are not trimmed, and an empty string gives an empty
            ' set.
            Return New HashSet(Of String)(m_Children.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
        End Function
        ''' <summary>
        ''' Returns False only when rowNode is Nothing. Children are applied in order, so a tag that
        ''' appears twice keeps its later value. Fields without a matching child keep their current
        ''' values, and any exception is passed on.
        ''' </summary>
        Public Function ReadValuesFromRow(ByVal rowNode As Interop.DNode) As Boolean
            Try
                If IsNothing(rowNode) Then Return False

                ' get values from graph
                For Each child As Interop.DNode In rowNode.Children
                    GetValueFromNode(child)
                Next

                Return True
            Catch EX As Exception
                Throw EX
            End Try
        End Function
        ''' <summary>
        ''' Unknown tags are ignored. A string value of Nothing is stored as String.Empty so the
        ''' fields never hold Nothing, while ISROOTGROUP is read through GetValueBool.
        ''' </summary>
        Protected Overridable Sub GetValueFromNode(ByVal node As Interop.DNode)
            Select Case node.Type
                Case "KEY" : m_Key = node.Value : If IsNothing(m_Key) Then m_Key = String.Empty
                Case "VALUE" : m_Value = node.Value : If IsNothing(m_Value) Then m_Value = String.Empty
                Case "TYPE" : m_Type = node.Value : If IsNothing(m_Type) Then m_Type = String.Empty
                Case "COMMENT" : m_Comment = node.Value : If IsNothing(m_Comment) Then m_Comment = String.Empty
                Case "ISROOTGROUP" : m_isRootGroup = node.GetValueBool
                Case "CHILDREN" : m_Children = node.Value : If IsNothing(m_Children) Then m_Children = String.Empty
                Case "SUBTYPE" : m_SubType = node.Value : If IsNothing(m_SubType) Then m_SubType = String.Empty
                Case "IMAGENAME" : m_ImageName = node.Value : If IsNothing(m_ImageName) Then m_ImageName = String.Empty
            End Select
        End Sub
        ''' <summary>
        ''' Writes the fields in a fixed order. Subclasses call this method first and then append
        ''' their own tag.
        ''' </summary>
        Public Overridable Function WriteValuesToRow(ByVal rowNode As Interop.DNode) As Boolean
            Try
                If IsNothing(rowNode) Then Return False

                ' write values to graph
                Dim child As Interop.DNode
                child = rowNode.CreateChild("KEY")
                child.SetValueString(m_Key)
                child = rowNode.CreateChild("VALUE")
                child.SetValueString(m_Value)
                child = rowNode.CreateChild("TYPE")
                child.SetValueString(m_Type)
                child = rowNode.CreateChild("COMMENT")
                child.SetValueString(m_Comment)
                child = rowNode.CreateChild("ISROOTGROUP")
                child.SetValueBool(m_isRootGroup)
                child = rowNode.CreateChild("CHILDREN")
                child.SetValueString(m_Children)
                child = rowNode.CreateChild("SUBTYPE")
                child.SetValueString(m_SubType)
                child = rowNode.CreateChild("IMAGENAME")
                child.SetValueString(m_ImageName)

                ' CLIENT and TARGETSYSTEM are written as the fixed strings "0" and "1".
                ' GetValueFromNode has no case for them, so they are not read back.
                child = rowNode.CreateChild("CLIENT")
                child.SetValueString("0")
                child = rowNode.CreateChild("TARGETSYSTEM")
                child.SetValueString("1")

                Return True
            Catch EX As Exception
                Throw EX
            End Try
		End Function


		''' <summary>
		''' The setter is Friend, so only this assembly can set Parent. Neither ReadValuesFromRow
		''' nor Assign touches it.
		''' </summary>
		Property Parent() As String
			Get
				Return Me.m_Parent
			End Get
			Friend Set(ByVal Value As String)
				Me.m_Parent = Value
			End Set
		End Property

		Property Key() As String
			Get
                Return m_Key
			End Get
			Set(ByVal Value As String)
                m_Key = Value
			End Set
		End Property

        Property Value() As String
			Get
                Return m_Value
			End Get
			Set(ByVal Value As String)
                m_Value = Value
			End Set
		End Property

		Property Type() As String
			Get
                Return m_Type
			End Get
			Set(ByVal Value As String)
                m_Type = Value
			End Set
		End Property

		Property Comment() As String
			Get
                Return m_Comment
			End Get
			Set(ByVal Value As String)
                m_Comment = Value
			End Set
        End Property
        Property isRootGroup() As Boolean
            Get
                Return m_isRootGroup
            End Get
            Set(ByVal Value As Boolean)
                m_isRootGroup = Value
            End Set
        End Property
        Property Children() As String
            Get
                Return m_Children
            End Get
            Set(ByVal Value As String)
                m_Children = Value
            End Set
        End Property

		Property SubType() As String
			Get
                Return m_SubType
			End Get
			Set(ByVal Value As String)
                m_SubType = Value
			End Set
		End Property

		Property ImageName() As String
			Get
                Return m_ImageName
			End Get
			Set(ByVal Value As String)
                m_ImageName = Value
			End Set
		End Property

    End Class


    ''' <summary>
    ''' Adds a LISTDELIMITER tag to the base fields. The delimiter starts as String.Empty, and a
    ''' value of Nothing read from a row is also stored as String.Empty.
    ''' </summary>
    Public Class SerializedParamStringList
        Inherits SerializedParam
        Private m_ListDelimiter As String = String.Empty

        ''' <summary>
        ''' Handles its own tag first and passes every other tag to the base mapping, so the base
        ''' fields still load.
        ''' </summary>
        Protected Overrides Sub GetValueFromNode(ByVal node As Interop.DNode)
            Select Case node.Type
                Case "LISTDELIMITER" : m_ListDelimiter = node.Value : If IsNothing(m_ListDelimiter) Then m_ListDelimiter = String.Empty
                Case Else : MyBase.GetValueFromNode(node)
            End Select
        End Sub

        Public Overrides Function WriteValuesToRow(ByVal rowNode As Interop.DNode) As Boolean
            Try
                ' The base fields are written before LISTDELIMITER, and a False from the base (a
                ' Nothing row) is returned unchanged.
                If Not MyBase.WriteValuesToRow(rowNode) Then Return False
                Dim child As Interop.DNode
                child = rowNode.CreateChild("LISTDELIMITER")
                child.SetValueString(m_ListDelimiter)
                Return True
            Catch EX As Exception
                Throw EX
            End Try
        End Function

        Public Property ListDelimiter() As String
            Get
                Return m_ListDelimiter
            End Get
            Set(ByVal value As String)
                m_ListDelimiter = value
            End Set
        End Property
    End Class


    Public Class SerializedParamRegExp
        Inherits SerializedParam

    End Class


    ''' <summary>
    ''' Adds an integer BITCOUNT tag, read and written through the node's int accessors rather than
    ''' as a string. It stays 0 until it is read or set.
    ''' </summary>
    Public Class SerializedParamBitMask
        Inherits SerializedParam
        Private m_BitCount As Integer

        Protected Overrides Sub GetValueFromNode(ByVal node As Interop.DNode)
            Select Case node.Type
                Case "BITCOUNT" : m_BitCount = node.GetValueInt
                Case Else : MyBase.GetValueFromNode(node)
            End Select
        End Sub

        Public Overrides Function WriteValuesToRow(ByVal rowNode As Interop.DNode) As Boolean
            Try
                If Not MyBase.WriteValuesToRow(rowNode) Then Return False
                Dim child As Interop.DNode
                child = rowNode.CreateChild("BITCOUNT")
                child.SetValueInt(m_BitCount)
                Return True
            Catch EX As Exception
                Throw EX
            End Try
        End Function


        Public Property BitCount() As Integer
            Get
                Return m_BitCount
            End Get
            Set(ByVal Value As Integer)
                m_BitCount = Value
            End Set
        End Property
    End Class

	''' <summary>
	''' A plain list of parameters that can hold any SerializedParam subclass.
	''' </summary>
	Public Class SerializedParamList
		Inherits List(Of SerializedParam)

	End Class

End Namespace
