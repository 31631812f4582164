Option Strict On
Option Explicit On

Namespace SPAP
    ''' <summary>
    ''' Holds one configuration entry. All values are kept as plain strings, and nothing here parses
    ''' them or checks them against StoredType or RequestType. String fields stay Nothing until set.
    ''' CSupportConfig.Add sets all nine.
    ''' </summary>
    <Serializable(), CLSCompliant(True)> Friend Class CSupportConfigItem
        ''' <summary>
        ''' Holds one configuration entry in nine private fields, each exposed through a read-write
        ''' property that only stores or returns the value. Every getter and setter wraps its single
        ''' statement in the same Try block. That block rethrows any caught exception as an
        ''' ApplicationException and keeps the original exception as InnerException. With no
        ''' constructor, each field starts at its type default, and properties can be set in any
        ''' order. The class is marked Serializable, so all nine fields, including the timestamp,
        ''' are written with a serialized instance.
        ''' </summary>
        Private m_Key As String
        Private m_DefaultValue As String
        Private m_ConfigValue As String
        Private m_Comment As String
        ''' <summary>
        ''' RequestType and StoredType are independent fields, so setting one never changes the
        ''' other.
        ''' </summary>
        Private m_RequestType As String
        Private m_StoredType As String
        Private m_TargetSystem As String
        Private m_StoredInConfig As Boolean
        ''' <summary>
        ''' Being a Date value, it keeps whatever Kind it was assigned with, so a local time from
        ''' Now stays local and nothing here converts it to UTC.
        ''' </summary>
        Private m_TimeStamp As Date

        ''' <summary>
        ''' Matches the dictionary key only at the time of Add. Changing it afterwards does not move
        ''' the item to a new key in CSupportConfig.
        ''' </summary>
        Public Property Key() As String
            Get
                Try
                    ' Returns the stored reference unchanged, so a key set to Nothing reads back
                    ' as Nothing and an empty string reads back as empty, with no trimming or case
                    ' folding.
                    Return m_Key
                Catch ex As Exception
                    ' The wrapper chooses its message by whether the caught exception already
                    ' carries an inner exception; when it has none, the new ApplicationException
                    ' reuses the message as it is.
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        ' When there is a nested cause, the caught exception's stack trace is
                        ' appended after a CrLf, so a message "Bad value" becomes "Bad value", a
                        ' line break, then the trace text, while the caught exception is still
                        ' passed as InnerException.
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ' Overwrites the key with no check for Nothing, empty or a value that another
                    ' item already uses.
                    m_Key = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Stored exactly as passed to Add. This class never falls back from ConfigValue to
        ''' DefaultValue.
        ''' </summary>
        Public Property DefaultValue() As String
            Get
                Try
                    ' Returns only the stored default and never derives it from ConfigValue or
                    ' StoredType.
                    Return m_DefaultValue
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ' Overwriting the default leaves ConfigValue untouched, so changing a default
                    ' never alters a value that was already set.
                    m_DefaultValue = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' May be Nothing or empty regardless of DefaultValue. Nothing in this class compares the
        ''' two.
        ''' </summary>
        Public Property ConfigValue() As String
            Get
                Try
                    Return m_ConfigValue
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ' The string is kept verbatim, so a setting such as "10" or "abc" is accepted
                    ' alike, and any reader that needs a number must parse it and handle failure
                    ' itself.
                    m_ConfigValue = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Free text stored as given.
        ''' </summary>
        Public Property Comment() As String
            Get
                Try
                    ' Any length and any characters, including CrLf, come back exactly as stored,
                    ' because nothing here escapes or shortens them.
                    Return m_Comment
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    m_Comment = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Free text. No set of allowed values is enforced here.
        ''' </summary>
        Public Property RequestType() As String
            Get
                Try
                    Return m_RequestType
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ' Accepts Nothing or empty the same as any other text.
                    m_RequestType = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Free text. ConfigValue and DefaultValue are not converted to this type.
        ''' </summary>
        Public Property StoredType() As String
            Get
                Try
                    ' The getter returns only the label and performs no conversion on either value
                    ' field.
                    Return m_StoredType
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ' Setting StoredType after the values are stored does not revalidate them, so
                    ' StoredType "Integer" alongside ConfigValue "abc" is accepted.
                    m_StoredType = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Free text stored as given. None of these support classes use it for a lookup.
        ''' </summary>
        Public Property TargetSystem() As String
            Get
                Try
                    Return m_TargetSystem
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ' The value is stored without any comparison to other items, so many items may
                    ' share one target system.
                    m_TargetSystem = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' False until set. CSupportConfig.Add takes it as a required argument, so items created
        ''' there always carry an explicit value.
        ''' </summary>
        Public Property StoredInConfig() As Boolean
            Get
                Try
                    ' As a Boolean it cannot hold Nothing, so unlike the string fields it has no
                    ' unset state apart from False.
                    Return m_StoredInConfig
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    ' Assigning the same value twice is harmless, because the field simply holds
                    ' the last value written.
                    m_StoredInConfig = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' CSupportConfig.Add sets this from Now, in local time, so it marks the last Add for that
        ''' key. It stays Date.MinValue if never set.
        ''' </summary>
        Public Property TimeStamp() As Date
            Get
                Try
                    ' Reading before any assignment returns the type's default date, and callers
                    ' that compare timestamps must allow for it.
                    Return m_TimeStamp
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Date)
                Try
                    ' The setter imposes no ordering, so a later assignment may move the time
                    ' backwards or store a value from another time zone.
                    m_TimeStamp = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        ' This is the same wrapping as in every other accessor, so a caller that
                        ' catches ApplicationException sees failures from any property of this
                        ' class in one form.
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

    End Class
End Namespace
