Partial Public Class ViewField
    ''' <summary>
    ''' The table of a view's fields in the base database of the field's entity, read under the
    ''' alias below for one field name and view ID.
    ''' </summary>
    Public Const ENTITY_FIELDS_BASE_TABLE As String = "ViewFields"
    Public Const ENTITY_FIELDS_HYPERLINKTARGETENTITY As String = "VF"
    Public Const ENTITY_FIELDS_NAME As String = "Name"
    Public Const ENTITY_FIELDS_VIEWID As String = "ViewID"
    Public Const ENTITY_FIELDS_SHOWHYPERLINKINVIEW As String = "ShowHyperlinkInView"
    Public Const ENTITY_FIELDS_SHOWDECRYPTED As String = "ShowDecrypted"
End Class
