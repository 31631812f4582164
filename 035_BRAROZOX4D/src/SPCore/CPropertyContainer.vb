' Reads and writes named string properties on a SuperDoc of the current job, choosing the storage
' for each property from the job configuration. A property registered at the document's level is
' stored directly when its configured type is String, and otherwise in a zipped DGraph blob under
' its own name. An unregistered property goes into a shared container blob whose name comes from
' the group and level. LoadValuesFromBlob and StoreValuesToBlob convert between such blobs and a
' string dictionary, and a store replaces the whole blob. For that reason a save into a container
' first loads it, changes one key and writes every entry back. GetInstance hands out one shared
' instance, and the Batch variants act on the current job's SuperDoc.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.LibDGraph2
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn
Imports System.Runtime.InteropServices

Namespace SPCore
Friend Class CPropertyContainer
    ''' <summary>
    ''' Created on the first call to GetInstance; the private constructor keeps other code from
    ''' creating further instances.
    ''' </summary>
    Private Shared _me As CPropertyContainer
    ''' <summary>
    ''' Container names for the SPAP group, one for each document level.
    ''' </summary>
    Dim ConBatch As String = "SPAPBatch"
    Dim ConUnit As String = "SPAPUnit"
    Dim ConDoc As String = "SPAPDocument"
    Dim ConPage As String = "SPAPPage"

    ''' <summary>
    ''' Container names for the UnregisteredProperties group. All four levels share one name, so at
    ''' every level these properties land in a blob of that same name on the given SuperDoc.
    ''' </summary>
    Dim PropContainerBatch As String = "UnregisteredProperties"
    Dim PropContainerUnit As String = "UnregisteredProperties"
    Dim PropContainerDoc As String = "UnregisteredProperties"
    Dim PropContainerPage As String = "UnregisteredProperties"

    Dim m_Values As Dictionary(Of String, String)

    Public Shared Function GetInstance() As CPropertyContainer
        Try

            If _me Is Nothing Then
                _me = New CPropertyContainer
            End If

            Return _me

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns DefaultValue without consulting the configuration when there is no current job or
    ''' the job has no SuperDoc.
    ''' </summary>
    Public Function LoadDocModelBatchProperty(ByVal Group As ePropertyContainer, ByVal PropertyName As String, ByVal DefaultValue As String) As String
        Try
            If Not App.CurrentJob Is Nothing AndAlso Not App.CurrentJob.SuperDoc Is Nothing Then
                Return LoadDocModelProperty(App.CurrentJob.SuperDoc, Group, PropertyName, DefaultValue)
            End If
            Return DefaultValue
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Any group or level not listed yields an empty string, which callers then pass to
    ''' DocPropertyExists like any other property name.
    ''' </summary>
    Private Function GetContainername(ByVal Group As ePropertyContainer, ByVal Level As Integer) As String
        Try
            Select Case Group
                Case ePropertyContainer.UnregisteredProperties
                    Select Case Level
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_PAGE
                            Return PropContainerPage
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_DOCUMENT
                            Return PropContainerDoc
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_UNIT
                            Return PropContainerUnit
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_BATCH
                            Return PropContainerBatch
                        Case Else
                            Return ""
                    End Select

                Case ePropertyContainer.SPAP
                    Select Case Level
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_PAGE
                            Return ConPage
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_DOCUMENT
                            Return ConDoc
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_UNIT
                            Return ConUnit
                        Case eDCoreSuperDocLevels.DCore_SDLEVEL_BATCH
                            Return ConBatch
                        Case Else
                            Return ""
                    End Select
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lookup order: a property registered in the configuration at the SuperDoc's level is read
    ''' from the document itself, and otherwise the key is searched in the group's container blob.
    ''' DefaultValue is returned when there is no current job, the key is absent, or the container
    ''' isn't registered.
    ''' </summary>
    Public Function LoadDocModelProperty(ByVal Superdoc As SuperDoc, ByVal Group As ePropertyContainer, ByVal PropertyName As String, ByVal DefaultValue As String) As String
        Try
            LoadDocModelProperty = DefaultValue
            If Not App.CurrentJob Is Nothing Then
                If App.Config.DocPropertyExists(Superdoc.Level, PropertyName) = True Then
                    Dim v As String
                    If (App.Config.DocPropertyType(Superdoc.Level, PropertyName) = GetType(String).FullName) Then
                        ' A registered String property that holds no value yields an empty string,
                        ' not DefaultValue.
                        v = CStr(Superdoc.UserProperty(PropertyName))
                        If v Is Nothing Then
                            Return ""
                        Else
                            Return v
                        End If
                    Else
                        ' A registered property that isn't a String lives in a blob named after
                        ' the property, holding one entry keyed by that same name, which is how
                        ' SaveDocModelProperty writes it.
                        Dim myDic As Dictionary(Of String, String) = LoadValuesFromBlob(Superdoc, PropertyName)
                        If myDic.ContainsKey(PropertyName) Then
                            Return myDic(PropertyName)
                        End If
                    End If

                Else
                    Dim s As String

                    ' Example: group SPAP at document level reads the blob "SPAPDocument" and
                    ' returns its PropertyName entry if present.
                    s = GetContainername(Group, Superdoc.Level)
                    ' This checks the current job's SuperDoc, not the Superdoc parameter.
                    If App.CurrentJob.SuperDoc IsNot Nothing Then
                        If App.Config.DocPropertyExists(Superdoc.Level, s) = True Then
                            Dim myDic As Dictionary(Of String, String) = LoadValuesFromBlob(Superdoc, s)
                            If myDic.ContainsKey(PropertyName) Then
                                Return myDic(PropertyName)
                            End If
                        End If
                    End If

                End If
            End If
            Return DefaultValue
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns False without saving when there is no current job or the job has no SuperDoc.
    ''' </summary>
    Public Function SaveDocModelBatchProperty(ByVal Group As ePropertyContainer, ByVal PropertyName As String, ByVal StoreValue As String, ByVal ClearIfEmpty As Boolean) As Boolean
        Try
            If Not App.CurrentJob Is Nothing AndAlso Not App.CurrentJob.SuperDoc Is Nothing Then
                Return SaveDocModelProperty(App.CurrentJob.SuperDoc, Group, PropertyName, StoreValue, ClearIfEmpty)
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Makes the same storage choice as LoadDocModelProperty. With ClearIfEmpty set, an empty
    ''' StoreValue removes the value instead of storing an empty string. A registered property
    ''' returns True once written, and a container returns True only when its blob write succeeds.
    ''' </summary>
    Public Function SaveDocModelProperty(ByVal Superdoc As SuperDoc, ByVal Group As ePropertyContainer, ByVal PropertyName As String, ByVal StoreValue As String, ByVal ClearIfEmpty As Boolean) As Boolean
        Try
            If Not App.CurrentJob Is Nothing Then
                If App.Config.DocPropertyExists(Superdoc.Level, PropertyName) = True Then
                    ' A StoreValue of Nothing also counts as empty here, since VB string
                    ' comparison treats Nothing as "".
                    If (ClearIfEmpty And StoreValue = "") Then
                        Superdoc.UserProperty(PropertyName) = Nothing
                    Else
                        If App.Config.DocPropertyType(Superdoc.Level, PropertyName) = GetType(String).FullName Then
                            Superdoc.UserProperty(PropertyName) = StoreValue
                        Else
                            Dim myDic As New Dictionary(Of String, String)
                            myDic.Add(PropertyName, StoreValue)
                            ' Writes a fresh blob holding only this one entry, which replaces the
                            ' property's previous blob content.
                            StoreValuesToBlob(Superdoc, PropertyName, myDic)
                        End If
                    End If
                    Return True
                Else
                    If App.CurrentJob.SuperDoc IsNot Nothing Then
                        Dim s As String
                        s = GetContainername(Group, Superdoc.Level)
                        If App.Config.DocPropertyExists(Superdoc.Level, s) = True Then
                            ' The blob is loaded first because StoreValuesToBlob replaces it
                            ' whole, and writing only the changed key would drop every other entry
                            ' in the container.
                            Dim myDic As Dictionary(Of String, String) = LoadValuesFromBlob(Superdoc, s)
                            If myDic.ContainsKey(PropertyName) Then
                                ' Example: with the key present, ClearIfEmpty True and StoreValue
                                ' "", the key is removed. With the key absent and the same inputs,
                                ' nothing is added, yet the unchanged blob is still rewritten and
                                ' True is returned.
                                If (ClearIfEmpty And StoreValue = "") Then
                                    myDic.Remove(PropertyName)
                                Else
                                    myDic(PropertyName) = StoreValue
                                End If
                            Else
                                If Not (ClearIfEmpty And StoreValue = "") Then
                                    myDic.Add(PropertyName, StoreValue)
                                End If
                            End If

                            If StoreValuesToBlob(Superdoc, s, myDic) = True Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty dictionary rather than Nothing when there is no job, the blob name is
    ''' unregistered or the blob holds no bytes, so callers can call ContainsKey directly.
    ''' </summary>
    Private Function LoadValuesFromBlob(ByVal SuperDoc As SuperDoc, ByVal BlobName As String) As Dictionary(Of String, String)
        Dim myDic As New Dictionary(Of String, String)
        Try
            If Not App.CurrentJob Is Nothing Then
                If App.Config.DocPropertyExists(SuperDoc.Level, BlobName) = True Then
                    If Not SuperDoc Is Nothing AndAlso SuperDoc.UserPropertySize(BlobName) > 0 Then
                        Dim graph As DGraph = SPCore.gObjectFactory.CreateDGraph
                        ' The stored bytes are read as a zipped DGraph, the same form
                        ' StoreValuesToBlob writes.
                        graph.LoadFromZippedBinaryBuffer(CType(SuperDoc.UserProperty(BlobName), Byte()))

                        If graph.HasChildren = True Then
                            Dim x As DNodeCollection
                            x = graph.Children
                            If x.Count > 0 Then
                                For Each node As DNode In x
                                    ' Each child becomes one entry keyed by its Type. Children
                                    ' without a Type are skipped, and for duplicate Types the
                                    ' first child wins.
                                    If node.Type <> "" Then
                                        If (node.Value).GetType Is GetType(String) Then
                                            If myDic.ContainsKey(node.Type) = False Then
                                                myDic.Add(node.Type, node.GetValueString)
                                            End If
                                        Else
                                            ' A value that isn't a string is logged and left out
                                            ' rather than converted.
                                            log_debug("LoadValuesFromBlob", "Invalid type! Expected type String but got type " & (node.Value).GetType.Name)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            Return myDic
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a new graph from scratch, with one child per dictionary key holding its value as a
    ''' string, and saves it zipped over the named property, so entries not in Values are lost.
    ''' Returns True after the write, and False when there is no job, the blob name isn't registered
    ''' or SuperDoc is Nothing.
    ''' </summary>
    Private Function StoreValuesToBlob(ByVal SuperDoc As SuperDoc, ByVal BlobName As String, ByVal Values As Dictionary(Of String, String)) As Boolean
        Try
            If Not App.CurrentJob Is Nothing Then
                If App.Config.DocPropertyExists(SuperDoc.Level, BlobName) = True Then
                    If Not SuperDoc Is Nothing Then
                        Dim graph As DGraph = SPCore.gObjectFactory.CreateDGraph
                        Dim node As DNode
                        For Each key As String In Values.Keys
                            node = graph.CreateChild(key, False)
                            node.SetValueString(Values(key))
                        Next

                        SuperDoc.UserProperty(BlobName) = graph.SaveToZippedBinaryBuffer

                        Return True
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function


End Class
End Namespace
