Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.FilterRules
Imports Zallevia.Framework.ExceptionManagement

Partial Public Class MitaNex

    Inherits MitaNexBase
    Implements System.Runtime.Serialization.ISerializable

#Region " Extender Support "

    ''' <summary>
    ''' Calls the full overload of SaveExtenderObjects without GUI and with an empty error string.
    ''' This wrapper is just to keep the code internally consistent, and is not intended to be called by the outside world.
    ''' </summary>
    ''' <param name="TransactionID">A unique identifier for the current transaction as well as for other transactional context.</param>
    Protected Overrides Function SaveExtenderObjects(ByVal TransactionID As String) As Boolean
        ' GUI is disabled here. A function result is handed to the ByRef ErrorString
        ' parameter, so VB passes a temporary, and any message the full overload writes there
        ' is lost to this caller.
        Return SaveExtenderObjects(False, StringDecoder.Decode(""), TransactionID)
    End Function

    ''' <summary>
    ''' Calls the full overload of SaveExtenderObjects with an empty error string.
    ''' This wrapper is just to keep the code internally consistent, and is not intended to be called by the outside world.
    ''' </summary>
    ''' <param name="AllowGUI">Whether user interface may be shown while saving.</param>
    ''' <param name="TransactionID">A unique identifier for the current transaction as well as for other transactional context.</param>
    Protected Overrides Function SaveExtenderObjects(ByVal AllowGUI As Boolean, ByVal TransactionID As String) As Boolean
        ' Same as the overload above, but AllowGUI is passed through. The error text written
        ' by the full overload is likewise discarded.
        Return SaveExtenderObjects(AllowGUI, StringDecoder.Decode(""), TransactionID)
    End Function

    ''' <summary>
    ''' Saves each extender object of this instance and stops at the first one that fails.
    ''' </summary>
    ''' <param name="AllowGUI">Whether user interface may be shown while saving.</param>
    ''' <param name="ErrorString">Receives the error description of a failed save.</param>
    ''' <param name="TransactionID">A unique identifier for the current transaction as well as for other transactional context.</param>
    Protected Overrides Function SaveExtenderObjects(ByVal AllowGUI As Boolean, ByRef ErrorString As String, Optional ByVal TransactionID As String = "") As Boolean
        ' Extenders are saved in list order. An empty list saves nothing and returns True.
        ' Saving stops at the first failure, so later extenders are not attempted and earlier
        ' ones are not undone by this method.
        For n As Long = 0 To ExtenderObjects.Count - 1
            ' The cast requires ExtenderObjects to be an ExtenderObjectList. Any other list
            ' type throws InvalidCastException, which is not caught here. ErrorString keeps
            ' whatever the failing save wrote into it.
            If CType(Me.ExtenderObjects, ExtenderObjectList)(CInt(n)).SaveExtenderObject(AllowGUI, ErrorString, TransactionID) = False Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Creates a generic entity instance of the extender entity, using the specified extender and parent generic entity and meta data.
    ''' </summary>
    ''' <param name="ExtenderGE">The extender GE which is the extender generic entity.</param>
    ''' <param name="ParentGE">The parent entity of the extender GE.</param>
    ''' <param name="ExtenderEntityMetaData">The extender's meta data.</param>
    ''' <returns>The extender object instance.</returns>
    Protected Overridable Function CreateExtenderInstance(ByVal ExtenderGE As MitaNexBase, ByVal ParentGE As MitaNexBase, ByVal ExtenderEntityMetadata As ExtenderEntityMetaData) As ExtenderInstanceBase
        ' Overridable so a subclass can return a different ExtenderInstanceBase implementation
        ' for the same arguments.
        Return New ExtenderInstance(ExtenderGE, ParentGE, ExtenderEntityMetadata)
    End Function

    ''' <summary>
    ''' Checks the SQL data type of the specified field against the data types that are handled specially for encryption.
    ''' Subclasses could override this method to treat fields differently.
    ''' </summary>
    ''' <param name="field">The field whose encryption requirement is checked.</param>
    ''' <returns>True if the field's SQL data type matches one of these data types, False otherwise or on error.</returns>
    Protected Overridable Function FieldEncryptionNotRequired(ByVal field As ZalleviaDataFieldBase) As Boolean
        ' Any exception is published and reported as False, which is the same result a field
        ' needing encryption gets.
        Try
            ' A null field or a null SQLDataType also falls through to False.
            If Not field Is Nothing Then
                If Not field.SQLDataType Is Nothing Then
                    ' Trimming and upper-casing make the match ignore surrounding spaces and
                    ' letter case. ToUpper uses the current culture.
                    Select Case field.SQLDataType.Trim.ToUpper()
                        Case StringDecoder.Decode("ᒿᒪᒻᒫᒲᒷᒪᒻᓂ")
                            Return True
                        Case StringDecoder.Decode("ᒿᒪᒻᒫᒲᒷᒪᒻᓂᒑᒶᒪᓁᒒ")
                            Return True
                        Case Else
                            Return False
                    End Select
                End If
            End If
            Return False
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Position, RecordId and Sequence start at -1 and IsSaved starts at False until a caller
    ''' sets them.
    ''' </summary>
    Private Class RecordIdHolder
        Public Key As String = ""
        Public Position As Long = -1
        Public RecordId As Long = -1
        Public IsSaved As Boolean = False
        Public Sequence As Long = -1
    End Class

    ''' <summary>
    ''' As a Structure, an assigned or passed EventSlot is a copy. Changing the copy leaves the
    ''' original slot as it was.
    ''' </summary>
    Private Structure EventSlot
        Public Name As String

        Public Events As ZalleviaDataFieldBase.ZalleviaDataFieldEvents
    End Structure

End Class
