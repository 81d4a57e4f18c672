Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

''' <summary>
'''The collection class that holds the data fields for our Generic Entity object
'''It is inherited from the new ZalleviaDataFieldsBase class which implements a lot of 
'''functionality that needs not reside in this class as it is not customized for proper GE 
'''functionality..
''' </summary>
''' <remarks></remarks>
Public Class ZalleviaDataFields
    Inherits ZalleviaDataFieldsBase

    Public Sub New(ByVal GE As MitaNexBase)
        MyBase.New(GE)
    End Sub
    ''' <summary>
    ''' Clone all fields from the DataFieldsToClone parameter - any fields currently in this 
    ''' collection are updated, while fields not in DataFieldsToClone are removed from this instance.
    ''' </summary>
    ''' <param name="DataFieldsToClone"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Clone(ByVal DataFieldsToClone As ZalleviaDataFieldsBase)
        Dim oSourceField As ZalleviaDataField
        Dim oDestField As ZalleviaDataField
        Dim oField As ZalleviaDataFieldBase
        Dim i As Integer

        ' loop through each data field defined for the Entity object
        ' we iterate through the object's fields for two reasons:
        '   (1) the list of cloned fields might not contain all the same fields as the original
        '       (for example, the original entity may select records, then add a record to know
        '       the defaults, so the clone may not contain the same fields)
        '   (2) we can use the Clone method which will copy field properties for each field
        '       rather than just setting the proper index and the value
        For Each oSourceField In DataFieldsToClone
            ' A field already present keeps its object and is updated in place through its own
            ' Clone, so only its properties change, not its identity in this collection.
            If IndexOf(oSourceField.Name) >= 0 Then
                Me.Item(oSourceField.Name).Clone(oSourceField)
            Else
                ' A new field is bound to this collection's GE, not the source's, and then
                ' takes its properties from the source field.
                oDestField = New ZalleviaDataField(Me.m_GE, oSourceField.Name)
                oDestField.Clone(oSourceField)
                ' Keyed by field name so that later IndexOf and Item lookups by name find it.
                MyBase.Add(oDestField, oSourceField.Name)
            End If
        Next

        ' now remove any fields that exist in this object but not the one we're
        ' cloning from
        For i = Me.Count To 1 Step -1
            ' This pass runs after the add pass, so fields just added are kept; an empty
            ' source leaves this collection empty.
            oField = Me.Item(i)
            ' if the other collection doesn't contain this field, remove it from this object
            If DataFieldsToClone.IndexOf(oField.Name) < 0 Then
                ' RemoveAt shifts later items down one place, but running from Count down
                ' to 1 means those items were already checked, so none is skipped.
                Me.RemoveAt(i)
            End If
        Next

    End Sub
End Class
