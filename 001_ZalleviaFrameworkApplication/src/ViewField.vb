' ViewField describes one column of a view and builds itself from one of two sources. The first is
' a metadata DataRow in which every column is optional, so a column that is present replaces the
' field's initializer value. The second is a set of explicit constructor arguments. Layout,
' formatting and entity-mapping values are then exposed through read-only properties. When a row
' carries ShowHyperlinkInView and a view is given, PopulateHyperlinkFields resolves the field's
' EntityFieldMetadata and follows join and link metadata through IsLinkedEntityAttribute and
' GetJoinQuery to find a hyperlink target. It stores that target and builds SelectSQL, which
' ProcessClick and GetLinkedFieldID later complete with a record ID to find and display the linked
' record.
Imports Zallevia.Framework.BusinessLogic

Partial Public Class ViewField

#Region "Public Interface"
    ''' <summary>
    ''' Builds the field from a row with no owning view. Entity is then taken only from an Entity
    ''' column, and the hyperlink lookup for the ShowHyperlinkInView column is skipped.
    ''' </summary>
    Friend Sub New(ByVal drField As DataRow)
        Me.New(drField, Nothing)
    End Sub

    ''' <summary>
    ''' Each block below first looks the column up by name in the row's table and leaves the field's
    ''' initializer value when the column is absent. View is stored first so that the Entity
    ''' fallback and the hyperlink lookup further down can use it.
    ''' </summary>
    Friend Sub New(ByVal drField As DataRow, ByVal View As ViewInfo)
        m_oView = View

        With drField
            ' Without this column Sequence stays at -1.
            If .Table.Columns.IndexOf("Sequence") <> -1 Then
                m_lSequence = Convert.ToInt32(.Item("Sequence"))
            End If
            ' FieldName wins over Name. If neither column exists, the field name stays "", and
            ' EntityField below falls back to that empty value.
            If .Table.Columns.IndexOf("FieldName") = -1 Then
                If .Table.Columns.IndexOf("Name") <> -1 Then
                    m_sFieldName = Convert.ToString(.Item("Name")).Trim
                End If
            Else
                m_sFieldName = Convert.ToString(.Item("FieldName")).Trim
            End If
            ' DisplayName falls back to Description and then to the field name. For example, a row
            ' with only Name "CustID " and Description "Customer" gives DisplayName "Customer" and
            ' FieldName "CustID".
            If .Table.Columns.IndexOf("DisplayName") = -1 Then
                If .Table.Columns.IndexOf("Description") <> -1 Then
                    m_sDisplayName = Convert.ToString(.Item("Description")).Trim
                Else
                    ' This relies on m_sFieldName having been read above, so the field name block
                    ' must stay ahead of this one.
                    m_sDisplayName = m_sFieldName
                End If
            Else
                m_sDisplayName = Convert.ToString(.Item("DisplayName")).Trim
            End If
            ' Description is kept in its own field even when it has also been used as the display
            ' name.
            If .Table.Columns.IndexOf("Description") <> -1 Then
                m_sDescription = Convert.ToString(.Item("Description")).Trim
            End If
            If .Table.Columns.IndexOf("SQLDataType") <> -1 Then
                m_sSQLDataType = Convert.ToString(.Item("SQLDataType")).Trim
            End If
            If .Table.Columns.IndexOf("SQLAllowNull") <> -1 Then
                ' Convert.ToBoolean throws on DBNull, so a row with this column needs a non-null
                ' value in it.
                m_bSQLAllowNull = Convert.ToBoolean(.Item("SQLAllowNull"))
            End If
            If .Table.Columns.IndexOf("Width") <> -1 Then
                m_lWidth = Convert.ToInt32(.Item("Width"))
            End If
            If .Table.Columns.IndexOf("DefaultAlignment") <> -1 Then
                ' The value is cast straight to the enum, but the DefaultAlignment property
                ' recomputes it from the SQL type before returning it.
                m_eDefaultAlignment = CType(.Item("DefaultAlignment"), ViewFieldAlignment)
            End If
            If .Table.Columns.IndexOf("TextColor") <> -1 Then
                ' Colors are kept as packed ARGB integers and turned into Color objects only when
                ' the property is read.
                m_lTextColor = Convert.ToInt32(.Item("TextColor"))
            End If
            If .Table.Columns.IndexOf("BackColor") <> -1 Then
                m_lBackColor = Convert.ToInt32(.Item("BackColor"))
            End If
            If .Table.Columns.IndexOf("UseViewFormatting") <> -1 Then
                m_bUseViewFormatting = Convert.ToBoolean(.Item("UseViewFormatting"))
            End If
            If .Table.Columns.IndexOf("TextAlignment") <> -1 Then
                ' The text is trimmed and upper-cased before matching. Text outside the four names
                ' leaves m_TextAlignment as it was.
                Select Case Trim(UCase(CStr(.Item("TextAlignment"))))
                    Case "DEFAULT"
                        m_TextAlignment = ViewFieldAlignment.DefaultAlignment
                    Case "LEFT"
                        m_TextAlignment = ViewFieldAlignment.Left
                    Case "RIGHT"
                        m_TextAlignment = ViewFieldAlignment.Right
                    Case "CENTER"
                        m_TextAlignment = ViewFieldAlignment.Center
                End Select
            End If
            If .Table.Columns.IndexOf("WrapText") <> -1 Then
                m_bWrapText = CBool(.Item("WrapText"))
            End If
            If .Table.Columns.IndexOf("FontName") <> -1 Then
                Try
                    ' DBNull becomes "". When the column is absent, m_sFontName stays Nothing
                    ' because it has no initializer.
                    If Not .Item("FontName") Is System.DBNull.Value Then
                        m_sFontName = CStr(.Item("FontName"))
                    Else
                        m_sFontName = ""
                    End If
                Finally
                End Try
            End If
            If .Table.Columns.IndexOf("FontSize") <> -1 Then
                ' CSng accepts any numeric cell, so a size stored as an integer becomes a Single.
                m_FontSize = CSng(.Item("FontSize"))
            End If
            If .Table.Columns.IndexOf("FormatCategory") <> -1 Then
                ' Matching ignores case and surrounding spaces. "Date and Time" needs its inner
                ' spaces to match, and any unmatched text leaves the category unchanged.
                Select Case Convert.ToString(.Item("FormatCategory")).Trim.ToUpper
                    Case "GENERAL"
                        m_eFormatCategory = ViewFieldFormatCategory.General
                    Case "NUMBER"
                        m_eFormatCategory = ViewFieldFormatCategory.Number
                    Case "CURRENCY"
                        m_eFormatCategory = ViewFieldFormatCategory.Currency
                    Case "DATE"
                        m_eFormatCategory = ViewFieldFormatCategory.DateFormat
                    Case "TIME"
                        m_eFormatCategory = ViewFieldFormatCategory.TimeFormat
                    Case "DATE AND TIME"
                        m_eFormatCategory = ViewFieldFormatCategory.DateAndTimeFormat
                    Case "PERCENTAGE"
                        m_eFormatCategory = ViewFieldFormatCategory.Percentage
                    Case "CUSTOM"
                        m_eFormatCategory = ViewFieldFormatCategory.Custom
                End Select
            End If
            If .Table.Columns.IndexOf("FormatNegativeNumType") <> -1 Then
                ' Only zero selects the minus sign. Any other integer, for example 1 or 2, selects
                ' parentheses.
                If CInt(.Item("FormatNegativeNumType")) = 0 Then
                    m_eFormatNegativeNumType = ViewFieldFormatNegativeNum.UseMinusSign
                Else
                    m_eFormatNegativeNumType = ViewFieldFormatNegativeNum.UseParenthesis
                End If
            End If
            If .Table.Columns.IndexOf("BorderStyle") <> -1 Then
                ' The border style name is matched like the format category. Unmatched text keeps
                ' the previous style.
                Select Case Convert.ToString(.Item("BorderStyle")).Trim.ToUpper
                    Case "DEFAULT"
                        m_eBorderStyle = ViewFieldBorderStyle.Default
                    Case "NONE"
                        m_eBorderStyle = ViewFieldBorderStyle.None
                    Case "FLAT"
                        m_eBorderStyle = ViewFieldBorderStyle.Flat
                    Case "DOUBLE"
                        m_eBorderStyle = ViewFieldBorderStyle.Double
                    Case "RAISED"
                        m_eBorderStyle = ViewFieldBorderStyle.Raised
                    Case "INSET"
                        m_eBorderStyle = ViewFieldBorderStyle.Inset
                    Case "GROOVE"
                        m_eBorderStyle = ViewFieldBorderStyle.Groove
                    Case "FILLET"
                        m_eBorderStyle = ViewFieldBorderStyle.Fillet
                    Case "DOTTED"
                        m_eBorderStyle = ViewFieldBorderStyle.Dotted
                End Select
            End If
            If .Table.Columns.IndexOf("FontBold") <> -1 Then
                m_bFontBold = CBool(.Item("FontBold"))
            End If
            If .Table.Columns.IndexOf("FontItalic") <> -1 Then
                m_bFontItalic = CBool(.Item("FontItalic"))
            End If
            If .Table.Columns.IndexOf("FontUnderline") <> -1 Then
                m_bFontUnderline = CBool(.Item("FontUnderline"))
            End If
            If .Table.Columns.IndexOf("CustomFormat") <> -1 Then
                m_bCustomFormat = CBool(.Item("CustomFormat"))
            End If
            If .Table.Columns.IndexOf("FormatDecimalPlaces") <> -1 Then
                ' Without this column the field keeps its default of 2 decimal places.
                m_lFormatDecimalPlaces = CInt(.Item("FormatDecimalPlaces"))
            End If
            If .Table.Columns.IndexOf("FormatUse1000Separator") <> -1 Then
                m_bFormatUse1000Separator = CBool(.Item("FormatUse1000Separator"))
            End If
            If .Table.Columns.IndexOf("FormatString") <> -1 Then
                Try
                    ' As with FontName, DBNull becomes "", and an absent column leaves Nothing.
                    If Not .Item("FormatString") Is System.DBNull.Value Then
                        m_sFormatString = CStr(.Item("FormatString"))
                    Else
                        m_sFormatString = ""
                    End If
                Finally
                End Try
            End If
            If .Table.Columns.IndexOf("BorderColor") <> -1 Then
                Try
                    m_lBorderColor = CInt(.Item("BorderColor"))
                Finally
                End Try
            End If
            If .Table.Columns.IndexOf("BorderWidth") <> -1 Then
                Try
                    m_lBorderWidth = CInt(.Item("BorderWidth"))
                Finally
                End Try
            End If
            ' Entity resolves in this order: the Entity column, then the view's EntityName, and
            ' otherwise it stays "".
            If .Table.Columns.IndexOf("Entity") = -1 Then
                If Not View Is Nothing Then
                    m_sEntity = View.EntityName
                End If
            Else
                m_sEntity = Convert.ToString(.Item("Entity")).Trim
            End If
            ' EntityField defaults to the field name read above, so a row without this column maps
            ' onto the entity field of the same name.
            If .Table.Columns.IndexOf("EntityField") = -1 Then
                m_sEntityField = m_sFieldName
            Else
                m_sEntityField = Convert.ToString(.Item("EntityField")).Trim
            End If
            ' The hyperlink targets are stored untrimmed. Convert.ToString gives "" for DBNull.
            If .Table.Columns.IndexOf("HyperlinkTargetField") <> -1 Then
                Try
                    m_sHyperlinkTargetField = Convert.ToString(.Item("HyperlinkTargetField"))
                Finally
                End Try
            End If
            If .Table.Columns.IndexOf("HyperlinkTargetEntity") <> -1 Then
                Try
                    m_sHyperlinkTargetEntity = Convert.ToString(.Item("HyperlinkTargetEntity"))
                Finally
                End Try
            End If
            ' Only the presence of the column triggers the lookup, and only when a view exists.
            ' The raw cell value is passed, and False means no settings are read from the
            ' database. This call needs Entity and EntityField to be set already, because it
            ' resolves EntityFieldMetadata from them.
            If .Table.Columns.IndexOf("ShowHyperlinkInView") <> -1 Then
                Try
                    If Not View Is Nothing Then
                        PopulateHyperlinkFields(View.Application(), .Item("ShowHyperlinkInView"), False, View.ViewID)
                    End If
                Finally
                End Try
            End If
            ' This block and the ones below must come after PopulateHyperlinkFields. That call
            ' resets Visible to True and AggregateFunction to None when it is given no values, so
            ' reading these columns afterwards lets the row's values win.
            If .Table.Columns.IndexOf("ShowDecrypted") <> -1 Then
                ' A DBNull cell leaves ShowDecrypted at its default of False.
                If Not .Item("ShowDecrypted").Equals(DBNull.Value) Then
                    m_bShowDecrypted = Convert.ToBoolean(.Item("ShowDecrypted"))
                End If
            End If
            If .Table.Columns.IndexOf("HyperlinkTargetEntityID") <> -1 Then
                ' A non-null row value replaces any target entity ID that the hyperlink resolution
                ' above may have set.
                If Not .Item("HyperlinkTargetEntityID").Equals(DBNull.Value) Then
                    m_lHyperLinkTargetEntityID = Convert.ToInt64(.Item("HyperlinkTargetEntityID"))
                End If
            End If

            If .Table.Columns.IndexOf("Visible") <> -1 Then
                If Not .Item("Visible").Equals(DBNull.Value) Then
                    m_bVisible = Convert.ToBoolean(.Item("Visible"))
                End If
            End If

            If .Table.Columns.IndexOf("AggregateFunction") <> -1 Then
                If Not .Item("AggregateFunction").Equals(DBNull.Value) Then
                    ' The integer in the row is cast directly to the grid library's aggregate
                    ' enum.
                    m_AggregateFunction = CType(.Item("AggregateFunction"), C1.Win.C1FlexGrid.AggregateEnum)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Entity and EntityField are empty and no application is given. EntityField therefore becomes
    ''' FieldName, and EntityFieldMetadata has nothing to resolve against and returns Nothing.
    ''' </summary>
    Public Sub New(ByVal FieldName As String, ByVal DisplayName As String, ByVal Description As String, ByVal SQLDataType As String, ByVal Width As Integer)
        Me.New(FieldName, DisplayName, Description, SQLDataType, Width, "", "", Nothing)
    End Sub

    ''' <summary>
    ''' Every string argument except Entity and EntityField is trimmed, so FieldName, DisplayName,
    ''' Description and SQLDataType must not be Nothing. m_oView is left at Nothing, which means
    ''' EntityFieldMetadata resolves through Application instead.
    ''' </summary>
    Public Sub New(ByVal FieldName As String, ByVal DisplayName As String, ByVal Description As String, ByVal SQLDataType As String, ByVal Width As Integer, ByVal Entity As String, ByVal EntityField As String, ByVal Application As ValroVan)
        m_sFieldName = FieldName.Trim
        m_sDisplayName = DisplayName.Trim
        m_sDescription = Description.Trim
        m_sSQLDataType = SQLDataType.Trim
        m_lWidth = Width
        m_oApplication = Application
        m_sEntity = Entity
        ' An empty EntityField falls back to the already trimmed field name. For example,
        ' FieldName " Qty " with EntityField "" gives EntityField "Qty".
        If EntityField = "" Then
            m_sEntityField = m_sFieldName
        Else
            m_sEntityField = EntityField
        End If
    End Sub

    ''' <summary>
    ''' This has the same defaults as the width-only overload, with SQLAllowNull also passed
    ''' through.
    ''' </summary>
    Public Sub New(ByVal FieldName As String, ByVal DisplayName As String, ByVal Description As String, ByVal SQLDataType As String, ByVal SQLAllowNull As Boolean, ByVal Width As Integer)
        Me.New(FieldName, DisplayName, Description, SQLDataType, SQLAllowNull, Width, "", "", Nothing)
    End Sub

    ''' <summary>
    ''' This matches the other explicit constructor but also sets SQLAllowNull and clears m_oView
    ''' explicitly.
    ''' </summary>
    Public Sub New(ByVal FieldName As String, ByVal DisplayName As String, ByVal Description As String, ByVal SQLDataType As String, ByVal SQLAllowNull As Boolean, ByVal Width As Integer, ByVal Entity As String, ByVal EntityField As String, ByVal Application As ValroVan)
        m_sFieldName = FieldName.Trim
        m_sDisplayName = DisplayName.Trim
        m_sDescription = Description.Trim
        m_sSQLDataType = SQLDataType.Trim
        m_bSQLAllowNull = SQLAllowNull
        m_lWidth = Width
        m_oView = Nothing
        m_oApplication = Application
        m_sEntity = Entity
        If EntityField = "" Then
            m_sEntityField = m_sFieldName
        Else
            m_sEntityField = EntityField
        End If
    End Sub

    ''' <summary>
    ''' Returns the Sequence of the column used to sort the columns of the view when the Field Layout is created.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Sequence() As Integer
        Get
            Return m_lSequence
        End Get
    End Property

    ''' <summary>
    ''' Returns the Field Name, which is the same as the name of the underlying data source field
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property FieldName() As String
        Get
            Return m_sFieldName
        End Get
    End Property

    ''' <summary>
    ''' Returns the display name of the field, which will default to the Description or the FieldName if no DisplayName exists.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property DisplayName() As String
        Get
            Return m_sDisplayName
        End Get
    End Property

    ''' <summary>
    ''' Returns the Description of the field
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Description() As String
        Get
            Return m_sDescription
        End Get
    End Property

    ''' <summary>
    ''' Returns the Width of the column
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Width() As Integer
        Get
            Return m_lWidth
        End Get
    End Property

    ''' <summary>
    ''' Returns the SQL Datatype for the column.  If you are creating your field using one of the non-default constructors, you will need to provide a valid SQL
    ''' data type string
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SQLDataType() As String
        Get
            Return m_sSQLDataType
        End Get
    End Property

    ''' <summary>
    ''' Returns a bolean flag to indicate if the field/column allows a NULL value when saved to the database.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SQLAllowNull() As Boolean
        Get
            Return m_bSQLAllowNull
        End Get
    End Property

    ''' <summary>
    ''' Returns the system-suggested alignment for the field, based on the data type of the column.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultAlignment() As ViewFieldAlignment
        Get
            ' This is recomputed from ZalleviaFieldType on every read, so a value loaded from the
            ' DefaultAlignment column is replaced before it is returned.
            Select Case ZalleviaFieldType
                ' Example: "nvarchar" maps to Character and gives Left, and "int" or "datetime"
                ' gives Right. "time" maps to Time, which none of the cases names, so it falls to
                ' Case Else and gives Left.
                Case ZalleviaDataFieldType.Character
                    m_eDefaultAlignment = ViewFieldAlignment.Left
                Case ZalleviaDataFieldType.Number, ZalleviaDataFieldType.DateTime
                    m_eDefaultAlignment = ViewFieldAlignment.Right
                Case Else
                    m_eDefaultAlignment = ViewFieldAlignment.Left
            End Select
            Return m_eDefaultAlignment
        End Get
    End Property

    Public ReadOnly Property BackColor() As System.Drawing.Color
        Get
            ' Color.FromArgb reads the integer as alpha, red, green and blue bytes. The default of
            ' -1 is all bits set, which gives opaque white.
            Return System.Drawing.Color.FromArgb(m_lBackColor)
        End Get
    End Property

    Public ReadOnly Property TextColor() As System.Drawing.Color
        Get
            ' The same packing applies here, so a field with no TextColor column also reports
            ' opaque white.
            Return System.Drawing.Color.FromArgb(m_lTextColor)
        End Get
    End Property

    Public ReadOnly Property Visible() As Boolean
        Get
            Return m_bVisible
        End Get
    End Property

    Public ReadOnly Property AllowResizing() As Boolean
        Get
            Return m_bAllowResizing
        End Get
    End Property

    Public ReadOnly Property WordWrap() As Boolean
        Get
            Return m_bWordWrap
        End Get
    End Property

    Public ReadOnly Property ZalleviaFieldType() As ZalleviaDataFieldType
        Get
            ' The whole type name is lower-cased and compared, with no length part removed.
            ' "VarChar" matches Character, but "varchar(50)" and unlisted types such as "decimal"
            ' fall to Case Else and count as Number.
            Select Case LCase(SQLDataType)
                Case "int"
                    Return ZalleviaDataFieldType.Number
                Case "char", "nchar", "nvarchar", "varchar", "ntext", "text"
                    Return ZalleviaDataFieldType.Character
                Case "datetime", "smalldatetime"
                    Return ZalleviaDataFieldType.DateTime
                Case "time"
                    Return ZalleviaDataFieldType.Time
                ' Binary data counts as Number.
                Case "binary", "image"
                    Return ZalleviaDataFieldType.Number
                ' Bit and GUID columns count as Character.
                Case "bit"
                    Return ZalleviaDataFieldType.Character
                Case "uniqueidentifier", "guid"
                    Return ZalleviaDataFieldType.Character
                Case Else
                    Return ZalleviaDataFieldType.Number
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the value of UseViewFormatting.  If UseViewFormatting is True, the 
    ''' view formatting properties will be used when displaying/using the Field Layout with controls.  If false, formatting properties will be ignored.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property UseViewFormatting() As Boolean
        Get
            Return m_bUseViewFormatting
        End Get
    End Property

    Public ReadOnly Property TextAlignment() As ViewFieldAlignment
        Get
            ' This is set only from a TextAlignment column in the row. It is separate from
            ' DefaultAlignment, which is derived from the SQL type.
            Return m_TextAlignment
        End Get
    End Property

    Public ReadOnly Property WrapText() As Boolean
        Get
            Return m_bWrapText
        End Get
    End Property

    Public ReadOnly Property FontName() As String
        Get
            Return m_sFontName
        End Get
    End Property

    Public ReadOnly Property FontSize() As Single
        Get
            Return m_FontSize
        End Get
    End Property

    Public ReadOnly Property FontBold() As Boolean
        Get
            Return m_bFontBold
        End Get
    End Property

    Public ReadOnly Property FontItalic() As Boolean
        Get
            Return m_bFontItalic
        End Get
    End Property

    Public ReadOnly Property FontUnderline() As Boolean
        Get
            Return m_bFontUnderline
        End Get
    End Property

    Public ReadOnly Property CustomFormat() As Boolean
        Get
            Return m_bCustomFormat
        End Get
    End Property

    Public ReadOnly Property FormatCategory() As ViewFieldFormatCategory
        Get
            Return m_eFormatCategory
        End Get
    End Property

    Public ReadOnly Property FormatDecimalPlaces() As Integer
        Get
            Return m_lFormatDecimalPlaces
        End Get
    End Property

    Public ReadOnly Property FormatUse1000Separator() As Boolean
        Get
            Return m_bFormatUse1000Separator
        End Get
    End Property

    Public ReadOnly Property FormatNegativeNumType() As ViewFieldFormatNegativeNum
        Get
            Return m_eFormatNegativeNumType
        End Get
    End Property

    Public ReadOnly Property FormatString() As String
        Get
            Return m_sFormatString
        End Get
    End Property

    Public ReadOnly Property BorderStyle() As ViewFieldBorderStyle
        Get
            Return m_eBorderStyle
        End Get
    End Property

    Public ReadOnly Property BorderColor() As System.Drawing.Color
        Get
            ' With no BorderColor column the stored value is 0, which FromArgb turns into fully
            ' transparent black.
            Return System.Drawing.Color.FromArgb(m_lBorderColor)
        End Get
    End Property

    Public ReadOnly Property BorderWidth() As Integer
        Get
            Return m_lBorderWidth
        End Get
    End Property
    ''' <summary>
    ''' The name of the Zallevia Entity that this field maps to (default Entity for the view, or alias to the field).  
    ''' May use EntityMetadata to retrieve more information about the entity metadata.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Entity() As String
        Get
            ' When empty, Entity is filled from the owning view's EntityName and kept, so later
            ' reads return the stored name.
            If m_sEntity = "" Then
                m_sEntity = m_oView.EntityName
            End If
            Return m_sEntity
        End Get
    End Property
    ''' <summary>
    ''' The name of the field in the Entity Property Entity. May use EntityMetaData.Fields(EntityField)
    ''' to retrieve full metadata about the Field in the Entity, and also may use ValroVan(Entity).EntityMetaData.Fields(EntityField).Name
    ''' to refer to the name of the field (Name, EntityField, and FieldName may all be different)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property EntityField() As String
        Get
            ' The fallback to FieldName is written back, so later reads return the stored value
            ' directly.
            If m_sEntityField = "" Then m_sEntityField = Me.FieldName
            Return m_sEntityField
        End Get
    End Property
    ''' <summary>
    ''' The Entity-Field-specific EntityFieldMetadata for this field in the Entity </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property EntityFieldMetadata() As EntityFieldMetaData
        Get
            ' Metadata is looked up again on each read, and the view's application is preferred
            ' over m_oApplication. GetEntityID greater than zero is taken to mean the entity
            ' exists. If neither lookup succeeds, the last value found, or Nothing, is returned.
            If m_oView IsNot Nothing Then
                'If the view exists then from the view get the ValroVan
                'Then check if the entity is valid or not, if it is valid then get the object for EntityFieldMetaData
                If m_oView.Application.GetEntityID(m_sEntity) > 0 Then
                    ' The lookup uses the raw m_sEntity and m_sEntityField rather than the Entity
                    ' and EntityField properties, so their fallbacks are not applied here.
                    m_EntityFieldMetaData = m_oView.Application.Entities(m_sEntity).EntityMetaData.Fields(m_sEntityField)
                End If
            ElseIf Not m_oApplication Is Nothing Then
                'If the view does not exists then from the ValroVan object check if the entity is valid or not 
                'and then get the object for EntityFieldMetaData
                If m_sEntity <> "" Then
                    If m_oApplication.GetEntityID(m_sEntity) > 0 Then
                        m_EntityFieldMetaData = m_oApplication.Entities(m_sEntity).EntityMetaData.Fields(m_sEntityField)
                    End If
                End If
            End If

            Return m_EntityFieldMetaData
        End Get

    End Property

    Public ReadOnly Property HyperlinkTargetField() As String
        Get
            Return m_sHyperlinkTargetField
        End Get
    End Property

    Public ReadOnly Property HyperlinkTargetEntity() As String
        Get
            Return m_sHyperlinkTargetEntity
        End Get
    End Property

    Public ReadOnly Property HyperlinkTargetEntityID() As Long
        Get
            ' Zero means no target has been found. The value is set by IsLinkedEntityAttribute or
            ' by a HyperlinkTargetEntityID column.
            Return m_lHyperLinkTargetEntityID
        End Get

    End Property

    ''' <summary>
    ''' Returns whether the field should show the decrypted or encrypted data.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowDecrypted() As Boolean
        Get
            Return m_bShowDecrypted
        End Get

    End Property

    Public ReadOnly Property AllowDecryption() As Boolean
        Get
            ' This flag is set while the hyperlink is being resolved, starting from the target
            ' field's EncryptData and then adjusted by SetEncryptionAttributeAllowed.
            Return m_bAllowDecryption
        End Get

    End Property

    ''' <summary>
    ''' Returns the aggregate function of the field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property AggregateFunction() As C1.Win.C1FlexGrid.AggregateEnum
        Get
            Return m_AggregateFunction
        End Get

    End Property

    ''' <summary>
    ''' This is writable because PopulateHyperlinkFields sets it from the target entity's attribute
    ''' when the stored setting means follow the target.
    ''' </summary>
    Public Property ShowHyperlinkInView() As Boolean
        Get
            Return m_bShowHyperlinkInView
        End Get
        Set(ByVal value As Boolean)
            m_bShowHyperlinkInView = value
        End Set
    End Property

    Public ReadOnly Property IsHyperlink() As Boolean
        Get
            ' This is True only after PopulateHyperlinkFields has found a valid entity link.
            Return m_IsHyperlink
        End Get
    End Property

    Public ReadOnly Property SelectSQL() As String
        Get
            ' The text ends with "=" and is meant to be completed with a record ID by
            ' GetLinkedFieldID.
            Return m_sSelectSQL
        End Get
    End Property

    Public ReadOnly Property AllowReadAccess() As Boolean
        Get
            ' This is computed from the target entity's read permission when a hyperlink is found,
            ' and stays False otherwise.
            Return m_bAllowReadAccess
        End Get
    End Property

    Public ReadOnly Property TargetEntityHyperlinkAttribute() As Boolean
        Get
            Return m_bTargetEntityHyperlinkAttribute
        End Get
    End Property

#End Region

#Region "Private Interface"
    ''' <summary>
    ''' -1 marks a field whose row had no Sequence column.
    ''' </summary>
    Private m_lSequence As Integer = -1
    Private m_sFieldName As String = ""
    Private m_sDisplayName As String = ""
    Private m_sDescription As String = ""
    Private m_sSQLDataType As String = ""
    Private m_bSQLAllowNull As Boolean = False '1/2006 - set default to false
    ''' <summary>
    ''' -1 marks that no width was supplied.
    ''' </summary>
    Private m_lWidth As Integer = -1
    Private m_eDefaultAlignment As ViewFieldAlignment = ViewFieldAlignment.DefaultAlignment '1/2006
    ''' <summary>
    ''' -1 packs to opaque white when read through TextColor or BackColor.
    ''' </summary>
    Private m_lTextColor As Integer = -1
    Private m_lBackColor As Integer = -1
    Private m_bVisible As Boolean = True
    Private m_bAllowResizing As Boolean = True
    Private m_bWordWrap As Boolean = True

    Private m_bUseViewFormatting As Boolean = True
    Private m_TextAlignment As ViewFieldAlignment 'No Instrinsic DefaultAlignment
    Private m_bWrapText As Boolean = True
    Private m_sFontName As String
    Private m_FontSize As Single
    Private m_bFontBold As Boolean
    Private m_bFontItalic As Boolean
    Private m_bFontUnderline As Boolean
    Private m_bCustomFormat As Boolean
    Private m_eFormatCategory As ViewFieldFormatCategory
    Private m_lFormatDecimalPlaces As Integer = 2
    Private m_bFormatUse1000Separator As Boolean
    Private m_eFormatNegativeNumType As ViewFieldFormatNegativeNum
    Private m_sFormatString As String
    Private m_eBorderStyle As ViewFieldBorderStyle
    Private m_lBorderColor As Integer
    Private m_lBorderWidth As Integer
    Private m_sEntity As String = ""
    Private m_sEntityField As String = ""
    Private m_oView As ViewInfo 'Reference to our view object, which we use to pass member variables (sb internal to our object)
    Private m_oApplication As ValroVan 'Reference to our Application object if we are not view-based 
    ''' <summary>
    ''' This holds the last metadata resolved by the EntityFieldMetadata property.
    ''' </summary>
    Private m_EntityFieldMetaData As EntityFieldMetaData
    Private m_sHyperlinkTargetField As String = ""
    Private m_sHyperlinkTargetEntity As String = ""
    Private m_lHyperLinkTargetEntityID As Long = 0
    Private m_bShowHyperlinkInView As Boolean = False
    Private m_bShowDecrypted As Boolean = False
    Private m_bHideDecrypted As Boolean = False
    Private m_bAllowDecryption As Boolean = False
    Private m_IsHyperlink As Boolean = False
    ''' <summary>
    ''' This is rebuilt by PopulateHyperlinkFields. It stays "" when the field is not a hyperlink.
    ''' </summary>
    Private m_sSelectSQL As String = ""
    ''' <summary>
    ''' This holds the FROM and INNER JOIN text that GetJoinQuery accumulates across the recursive
    ''' link walk.
    ''' </summary>
    Private m_sJoinSQL As String = ""
    ''' <summary>
    ''' Table aliases are formed from this prefix plus a counter, for example zViewBase0, zViewBase1
    ''' and so on.
    ''' </summary>
    Private m_sJoinName As String = "zViewBase"
    ''' <summary>
    ''' This holds the alias of the entity the join chain currently stands on, which is the one the
    ''' next join starts from.
    ''' </summary>
    Private m_sTempJoinSQL As String = ""
    ''' <summary>
    ''' This alias counter is not reset by PopulateHyperlinkFields, so repeated calls continue
    ''' numbering from where the last call stopped.
    ''' </summary>
    Private m_lTempSelectNum As Long = 0
    Private m_bAllowReadAccess As Boolean = False
    Private m_bTargetEntityHyperlinkAttribute As Boolean = False
    Private m_AggregateFunction As C1.Win.C1FlexGrid.AggregateEnum

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns whether the query for the given field of the entity finds a record
    ''' </summary>
    ''' <param name="oApplication">ValroVan</param>
    ''' <param name="sViewEntity">ViewEntity</param>
    ''' <param name="sAttributeName">AttributeName</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HasFieldAttributeAllowed(ByVal oApplication As ValroVan, ByVal sViewEntity As String, ByVal sAttributeName As String) As Boolean
        ' The query joins the entity base view (alias VBE) to the attributes table (alias RA) on
        ' AttributeValue equal to the view's Name. It filters on the given attribute name and on
        ' the numeric entity ID of sViewEntity. The result is False when there is no application,
        ' when the scalar comes back as Nothing, or when an error is published.
        Dim bAttributeValue As Boolean
        If oApplication IsNot Nothing Then
            Dim oData As Object
            Dim oDA As New Zallevia.Framework.DataServices.DataAction(oApplication.UserCredentials)
            Dim sSelectSQL As String = _
                  "SELECT RA.ID " _
                  & "FROM " & oApplication.GetEntityBaseDatabase(EntityInfo.ENTITY_NAME) & ".." & _
                  oApplication.GetEntityBaseView(EntityInfo.ENTITY_NAME) & " VBE LEFT JOIN " & _
                  ENTITY_ATTRIBUTES_TABLE & " RA ON " & _
                  "RA.AttributeValue=VBE.Name " _
                  & "WHERE VBE.Name='" & Replace(sAttributeName, "'", "''") & "' " _
                  & "AND RA.RecordID=" & oApplication.GetEntityID(sViewEntity)
            Try
                oData = oDA.ExecuteScalar(sSelectSQL)
                If Not oData Is Nothing Then
                    ' Any positive ID counts as found. Zero or a negative value gives False.
                    If System.Convert.ToInt64(oData) > 0 Then
                        bAttributeValue = True
                    Else
                        bAttributeValue = False
                    End If
                End If 'oData.Nothing

            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Publish(ex)
            End Try 'oDA.ExecuteScalar

        End If 'oApplication.Nothing

        Return bAttributeValue

    End Function

    ''' <summary>
    ''' Returns the value found by the query for the given field of the entity
    ''' </summary>
    ''' <param name="oApplication">ValroVan</param>
    ''' <param name="sViewEntity">ViewEntity</param>
    ''' <param name="sAttributeName">AttributeName</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetHyperlinkTargetValue(ByVal oApplication As ValroVan, ByVal sViewEntity As String, ByVal sAttributeName As String) As String
        ' This runs the same query as HasFieldAttributeAllowed but returns the matched
        ' AttributeValue. GetJoinQuery uses that value as a column name. The result is Nothing
        ' when there is no application or when the query fails.
        Dim AttributeValue As String
        If oApplication IsNot Nothing Then
            Dim oData As String
            Dim oDA As New Zallevia.Framework.DataServices.DataAction(oApplication.UserCredentials)
            Dim sSelectSQL As String = _
                  "SELECT RA.AttributeValue " _
                  & "FROM " & oApplication.GetEntityBaseDatabase(EntityInfo.ENTITY_NAME) & ".." & _
                  oApplication.GetEntityBaseView(EntityInfo.ENTITY_NAME) & " VBE LEFT JOIN " & _
                  ENTITY_ATTRIBUTES_TABLE & " RA ON " & _
                  "RA.AttributeValue=VBE.Name " _
                  & "WHERE VBE.Name='" & Replace(sAttributeName, "'", "''") & "' " _
                  & "AND RA.RecordID=" & oApplication.GetEntityID(sViewEntity)
            Try
                ' Convert.ToString turns a DBNull or Nothing scalar into "".
                oData = Convert.ToString(oDA.ExecuteScalar(sSelectSQL))
                AttributeValue = oData

            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Publish(ex)
            End Try 'oDA.ExecuteScalar

        End If 'oApplication.Nothing

        Return AttributeValue

    End Function

    ''' <summary>
    ''' This function would check for sub and super entity
    ''' </summary>
    ''' <param name="oApplication">ValroVan</param>
    ''' <param name="oEntityFieldMetaData">EntityFieldMetaData</param>
    ''' <param name="iLinkedCount">LinkedCount</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsLinkedEntityAttribute(ByVal oApplication As ValroVan, ByVal oEntityFieldMetaData As EntityFieldMetaData, ByRef iLinkedCount As Integer) As Boolean
        ' The function walks the field's metadata and handles three cases. A JoinedField goes up
        ' to a super entity and may recurse. A LinkedEntityField alone points at a linked entity.
        ' A field with neither is its own target, and that case counts as a hyperlink only when it
        ' is reached through recursion. Each case records the target entity, field, ID and
        ' decryption flag. It returns True only when the final metadata's LinkType is EntityType
        ' and EntityPermissionsCheck gives False. iLinkedCount tracks how deep the recursion has
        ' gone.
        If Not oApplication Is Nothing Then
            IsLinkedEntityAttribute = False
            Try
                If oEntityFieldMetaData.LinkedEntityField <> "" OrElse oEntityFieldMetaData.JoinedField <> "" Then
                    'JoinedField IS THE LINK FROM CHILD (THIS) ENTITY TO SUPER ENTITY
                    If oEntityFieldMetaData.JoinedField <> "" Then

                        ' The starting entity name and foreign key are captured before the
                        ' parameter is replaced below, because HasFieldAttributeAllowed needs the
                        ' original entity.
                        Dim sEntity As String = oEntityFieldMetaData.Entity.Name
                        Dim sForeignKey As String = oEntityFieldMetaData.JoinForeignKey
                        ' Passing False selects GetJoinQuery's foreign-key branch. It has to run
                        ' before the reassignment, because it reads this field's entity and
                        ' JoinedEntityBaseView.
                        GetJoinQuery(oApplication, oEntityFieldMetaData, False, sForeignKey)

                        ' From here on the metadata describes the joined field in the super
                        ' entity.
                        oEntityFieldMetaData = oApplication.Entities(oEntityFieldMetaData.JoinedEntity).EntityMetaData.Fields(oEntityFieldMetaData.JoinedField)

                        'SET TARGET ENTITY, FIELD AND ID
                        'Adding another check to verify if the joined field exists as a valid field of the linked entity
                        If oEntityFieldMetaData.InTable Then
                            m_lHyperLinkTargetEntityID = oEntityFieldMetaData.EntityID
                            m_bAllowDecryption = oEntityFieldMetaData.EncryptData
                            SetEncryptionAttributeAllowed(oApplication, oEntityFieldMetaData, m_bAllowDecryption)
                            m_sHyperlinkTargetEntity = oEntityFieldMetaData.Entity.Name
                            m_sHyperlinkTargetField = oEntityFieldMetaData.Name

                            'If Entity Link exists, it's a valid hyperlink
                            If oEntityFieldMetaData.LinkType = FieldLinkType.EntityType Then
                                ' The attribute check uses the entity and foreign key captured
                                ' before the metadata was replaced.
                                If HasFieldAttributeAllowed(oApplication, sEntity, sForeignKey) Then
                                    If EntityPermissionsCheck(oApplication, oEntityFieldMetaData) Then
                                        Return False
                                    End If
                                    Return True
                                End If
                                Return False
                            End If
                            Return False
                        Else
                            'IF THE JOINED FIELD OF THE JOINED ENTITY IS AGAIN A JOIN ENTITY FIELD CALL THIS FUNCTION RECURSIVELY
                            iLinkedCount = iLinkedCount + 1
                            ' The depth increase tells the no-link branch that it was reached
                            ' through a join. For example, if A joins to B.X and X is not InTable,
                            ' the walk recurses on X with count 1. If X has no links, it becomes
                            ' the target.
                            Return IsLinkedEntityAttribute(oApplication, oEntityFieldMetaData, iLinkedCount)
                        End If
                    Else
                        'SET TARGET ENTITY, FIELD AND ID
                        m_lHyperLinkTargetEntityID = oEntityFieldMetaData.EntityID
                        ' In a linked-only case the decryption flag comes from this field, but the
                        ' target is the linked entity and its field.
                        m_bAllowDecryption = oEntityFieldMetaData.EncryptData
                        SetEncryptionAttributeAllowed(oApplication, oEntityFieldMetaData, m_bAllowDecryption)

                        m_sHyperlinkTargetEntity = oEntityFieldMetaData.LinkedEntity
                        m_sHyperlinkTargetField = oEntityFieldMetaData.LinkedEntityField

                        'If Entity Link exists, it's a valid hyperlink
                        If oEntityFieldMetaData.LinkType = FieldLinkType.EntityType Then
                            ' Passing True adds an INNER JOIN from this field to the linked
                            ' entity's field.
                            GetJoinQuery(oApplication, oEntityFieldMetaData, True)
                            If EntityPermissionsCheck(oApplication, oEntityFieldMetaData) Then
                                Return False
                            End If
                            Return True
                        End If
                        Return False
                    End If
                Else
                    'SET TARGET ENTITY, FIELD AND ID
                    m_lHyperLinkTargetEntityID = oEntityFieldMetaData.EntityID
                    m_bAllowDecryption = oEntityFieldMetaData.EncryptData
                    SetEncryptionAttributeAllowed(oApplication, oEntityFieldMetaData, m_bAllowDecryption)

                    m_sHyperlinkTargetEntity = oEntityFieldMetaData.Entity.Name
                    m_sHyperlinkTargetField = oEntityFieldMetaData.Name
                    If iLinkedCount > 0 Then
                        'SET TARGET ENTITY, FIELD AND ID
                        m_lHyperLinkTargetEntityID = oEntityFieldMetaData.EntityID
                        m_bAllowDecryption = oEntityFieldMetaData.EncryptData
                        SetEncryptionAttributeAllowed(oApplication, oEntityFieldMetaData, m_bAllowDecryption)

                        m_sHyperlinkTargetEntity = oEntityFieldMetaData.Entity.Name
                        m_sHyperlinkTargetField = oEntityFieldMetaData.Name


                        'If Entity Link exists, it's a valid hyperlink
                        If oEntityFieldMetaData.LinkType = FieldLinkType.EntityType Then
                            If EntityPermissionsCheck(oApplication, oEntityFieldMetaData) Then
                                Return False
                            End If
                            Return True
                        End If
                        Return False
                    End If
                End If
            Catch ex As Exception
                ' An error is published and the result stays False.
                ExceptionManagement.ExceptionManager.Publish(ex)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Sets whether Encryption Attribute is allowed
    ''' </summary>
    ''' <param name="oApplication">ValroVan</param>
    ''' <param name="oEntityFieldMetaData">EntityFieldMetaData</param>
    ''' <param name="bAllowDecryption">AllowDecryption</param>
    Private Sub SetEncryptionAttributeAllowed(ByVal oApplication As ValroVan, ByVal oEntityFieldMetaData As EntityFieldMetaData, ByRef bAllowDecryption As Boolean)

        ' Callers pass m_bAllowDecryption itself as bAllowDecryption, so writes in the loop below
        ' change the field directly. Image fields are set to False before the list is read.
        If oEntityFieldMetaData.ExtendedType.ToUpper = ExtendedType.Image.ToString.ToUpper Then
            m_bAllowDecryption = False
        ElseIf oEntityFieldMetaData.Name.ToUpper = ENTITY_PASSWORD_COLUMN.ToUpper AndAlso oEntityFieldMetaData.Entity.Name.ToUpper = ENTITY_PERSONS Then

            m_bAllowDecryption = False
            Return
        End If

        Dim sEncryptedFieldList As String = ""
        ' The entity attribute holds "|"-separated entries.
        sEncryptedFieldList = oApplication.GetEntityAttribute(oEntityFieldMetaData.Entity.Name, "AllowDecryptionFieldList")

        'A list of fields may be delimited with the "|" character
        'Parse the entity attribute, look for specific field names followed by "EncryptionAllow" or "EncryptionDeny" 
        'The field name+EncryptionAllow/Deny is not case sensitive when searching for the individual field names
        If sEncryptedFieldList.Length > 0 Then
            Dim aryEncryption As String()
            aryEncryption = Split(sEncryptedFieldList, "|")
            If aryEncryption.Length > 0 Then
                Dim i As Integer
                For i = 0 To aryEncryption.Length - 1
                    'Check if the field has encryption type AllowDecryption 
                    If aryEncryption(i).ToUpper = oEntityFieldMetaData.Name.ToUpper & "ENCRYPTIONALLOW" AndAlso oEntityFieldMetaData.EncryptData Then
                        'If the field has encryption attribute, then show the decrypted value
                        bAllowDecryption = True
                        ' The first matching entry wins. A later Allow or Deny for the same field
                        ' is ignored.
                        Exit For
                    ElseIf aryEncryption(i).ToUpper = oEntityFieldMetaData.Name.ToUpper & "ENCRYPTIONDENY" AndAlso oEntityFieldMetaData.EncryptData Then
                        'If the field has encryption type Deny 
                        bAllowDecryption = False
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the join query based on the sub and super entity links
    ''' </summary>
    ''' <param name="oApplication">ValroVan</param>
    ''' <param name="oEntityFieldMetaData">EntityFieldMetaData</param>
    ''' <param name="bHasFieldAttributeAllowed">HasFieldAttributeAllowed</param>
    ''' <param name="sForeignKey">ForeignKey</param>
    ''' <remarks></remarks>
    Private Sub GetJoinQuery(ByVal oApplication As ValroVan, ByRef oEntityFieldMetaData As EntityFieldMetaData, ByVal bHasFieldAttributeAllowed As Boolean, Optional ByVal sForeignKey As String = "")

        ' m_sTempJoinSQL names the alias of the current entity. For example, with the counter at 0
        ' the current entity is zViewBase0 and the next entity joined becomes zViewBase1.
        m_sTempJoinSQL = m_sJoinName & CStr(m_lTempSelectNum)
        Dim sCurrentEntityView As String = oEntityFieldMetaData.Entity.BaseDatabase & ".." & oEntityFieldMetaData.Entity.BaseView & m_sTempJoinSQL 'Entity Select SQL
        Dim sCurrentEntityField As String = m_sTempJoinSQL & "." & oEntityFieldMetaData.Name
        ' In linked mode the counter advances and m_sTempJoinSQL moves to the new alias, so the
        ' next call joins from the linked entity. The ON clause equates the current alias's field
        ' with the linked alias's target field.
        If bHasFieldAttributeAllowed Then
            m_lTempSelectNum = m_lTempSelectNum + 1
            m_sTempJoinSQL = m_sJoinName & CStr(m_lTempSelectNum)
            Dim sLinkedEntityView As String = oApplication.Entities(oEntityFieldMetaData.LinkedEntity).BaseDatabase & ".." & oApplication.Entities(oEntityFieldMetaData.LinkedEntity).BaseView & m_sTempJoinSQL 'Entity Select SQL
            Dim sLinkedEntityField As String = m_sTempJoinSQL & "." & oApplication.Entities(oEntityFieldMetaData.LinkedEntity).EntityMetaData.Fields(oEntityFieldMetaData.LinkedEntityField).Name
            'CREATE FIRST SELECT STATEMENT IF NOT EXISTS
            If m_sJoinSQL = "" Then
                m_sJoinSQL = " FROM " & sCurrentEntityView & "  INNER JOIN " & sLinkedEntityView & "  ON " & sCurrentEntityField & "=" & sLinkedEntityField
            Else
                'APPEND TO FIRST SELECT STATEMENT
                m_sJoinSQL = m_sJoinSQL & "  INNER JOIN " & sLinkedEntityView & "  ON " & sCurrentEntityField & "=" & sLinkedEntityField
            End If
        ElseIf sForeignKey <> "" Then
            m_lTempSelectNum = m_lTempSelectNum + 1
            Dim sNewJoinName As String = m_sJoinName & CStr(m_lTempSelectNum)
            Dim sLinkedEntityView As String = oEntityFieldMetaData.JoinedEntityBaseView & sNewJoinName 'Entity Select SQL
            Dim sLinkedEntityField As String = sNewJoinName & "." & GetHyperlinkTargetValue(oApplication, oEntityFieldMetaData.Entity.Name, sForeignKey)
            'CREATE FIRST SELECT STATEMENT IF NOT EXISTS
            If m_sJoinSQL = "" Then
                ' The joined view is qualified with the current entity's database.
                m_sJoinSQL = " FROM " & sCurrentEntityView & "  INNER JOIN " & oEntityFieldMetaData.Entity.BaseDatabase & ".." & sLinkedEntityView & "  ON " & m_sTempJoinSQL & "." & sForeignKey & "=" & sLinkedEntityField
            Else
                'APPEND TO FIRST SELECT STATEMENT
                m_sJoinSQL = m_sJoinSQL & "  INNER JOIN " & oEntityFieldMetaData.Entity.BaseDatabase & ".." & sLinkedEntityView & "  ON " & m_sTempJoinSQL & "." & sForeignKey & "=" & sLinkedEntityField
            End If
            ' The alias moves here only after the ON clause has been built, because that clause
            ' still needed the previous alias.
            m_sTempJoinSQL = sNewJoinName
        End If
    End Sub

    ''' <summary>
    ''' Displays the linked record of the hyperlink target entity and returns its ID
    ''' </summary>
    ''' <param name="m_oDataAction">DataAction</param>
    ''' <param name="RecordID">RecordID</param>
    ''' <param name="bCache">If True, RecordID is already the ID of the target record</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProcessClick(ByVal m_oDataAction As Zallevia.Framework.DataServices.DataAction, ByVal RecordID As Long, ByVal bCache As Boolean) As Long
        ' With bCache set, RecordID is taken as the target record and displayed directly.
        ' Otherwise the ID is resolved through SelectSQL first. This needs an owning view. On an
        ' error the ID resolved so far, or 0, is returned.
        Dim lLinkedRecordID As Long
        Try
            If bCache Then
                m_oView.Application.DisplayEntityRecord(HyperlinkTargetEntity, RecordID)
                lLinkedRecordID = RecordID
                Return lLinkedRecordID
            End If
            ' GetLinkedFieldID returns 0 when nothing is found, and that 0 is then passed to
            ' DisplayEntityRecord.
            lLinkedRecordID = GetLinkedFieldID(m_oDataAction, RecordID)
            m_oView.Application.DisplayEntityRecord(HyperlinkTargetEntity, lLinkedRecordID)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
        Return lLinkedRecordID
    End Function

    ''' <summary>
    ''' Returns the ID of the linked record, using SelectSQL
    ''' </summary>
    ''' <param name="m_oDataAction">DataAction</param>
    ''' <param name="RecordID">RecordID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLinkedFieldID(ByVal m_oDataAction As Zallevia.Framework.DataServices.DataAction, ByVal RecordID As Long) As Long
        Dim lLinkedID As Long
        Dim oData As Object
        ' SelectSQL must have been built by PopulateHyperlinkFields. The record ID is appended as
        ' a number with no quoting.
        Dim sSQL As String = SelectSQL & CStr(RecordID)
        Try
            oData = m_oDataAction.ExecuteScalar(sSQL)
            If oData IsNot Nothing Then
                ' The scalar is converted through its string form. A Nothing scalar or a failed
                ' conversion leaves the ID at 0.
                lLinkedID = CLng(oData.ToString)
                Return lLinkedID
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
        Return lLinkedID
    End Function

    ''' <summary>
    ''' Populates Hyperlink Fields
    ''' </summary>
    ''' <param name="oApplication">Application</param>
    ''' <param name="ShowHyperlinkInView"></param>
    ''' <param name="b_getFieldFromDB"></param>
    ''' <param name="lViewRecordID"></param>
    ''' <remarks></remarks>
    Public Sub PopulateHyperlinkFields(ByVal oApplication As ValroVan, ByVal ShowHyperlinkInView As Object, ByVal b_getFieldFromDB As Boolean, ByVal lViewRecordID As Long)
        ' The select and join texts are cleared so that a repeat call does not append to an
        ' earlier chain. The alias counter is not cleared, and lBaseSelectNum below records where
        ' this chain starts.
        Dim bShowAllFields As Boolean = False
        m_sSelectSQL = ""
        m_sJoinSQL = ""
        Dim oAggregateFunction As Object
        Dim oShowDecrypted As Object = Nothing
        Dim oVisible As Object = Nothing
        oAggregateFunction = Nothing
        Try
            If oApplication IsNot Nothing Then

                ' Only when no ShowHyperlinkInView value is passed are the four settings read from
                ' the entity fields table, matched by field name and view ID. This needs
                ' UserCredentials, and also needs EntityFieldMetadata to resolve, because its
                ' entity supplies the database name.
                If b_getFieldFromDB Then
                    If oApplication.UserCredentials IsNot Nothing Then

                        If ShowHyperlinkInView Is Nothing Then
                            Dim oDA As New Zallevia.Framework.DataServices.DataAction(oApplication.UserCredentials)
                            Dim sSQL As String = "SELECT " & ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & "." & ViewField.ENTITY_FIELDS_SHOWHYPERLINKINVIEW & ", " & _
                                        ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & "." & ViewField.ENTITY_FIELDS_SHOWDECRYPTED & "," & _
                                        ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & "." & "Visible" & "," & _
                                        ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & "." & "AggregateFunction" & _
                                            " FROM " & EntityFieldMetadata.Entity.BaseDatabase & ".." & _
                                            ViewField.ENTITY_FIELDS_BASE_TABLE & " " & ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & _
                                            " WHERE " & ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & "." & _
                                            ViewField.ENTITY_FIELDS_NAME & "='" & Replace(FieldName, "'", "''") & _
                                            "' AND " & ViewField.ENTITY_FIELDS_HYPERLINKTARGETENTITY & "." & _
                                            ViewField.ENTITY_FIELDS_VIEWID & "=" & lViewRecordID
                            Dim oDS As DataTable
                            oDS = oDA.GetDataTable(sSQL)
                            If Not oDS Is Nothing Then
                                If oDS.Rows.Count > 0 Then
                                    ' Only the first matching row is used.
                                    ShowHyperlinkInView = oDS.Rows(0).Item(ViewField.ENTITY_FIELDS_SHOWHYPERLINKINVIEW)
                                    oShowDecrypted = oDS.Rows(0).Item(ViewField.ENTITY_FIELDS_SHOWDECRYPTED)
                                    oVisible = oDS.Rows(0).Item("Visible")
                                    oAggregateFunction = oDS.Rows(0).Item("AggregateFunction")
                                End If
                            End If
                        End If

                    Else
                        Throw New Exception("To load meta data from the database, set the UserCredentials property of the application first.")
                    End If
                End If

                ' Nothing, DBNull or 2 all mean that the target entity's attribute decides.
                ' Otherwise CBool applies, so 0 gives False and 1 gives True.
                If ShowHyperlinkInView Is Nothing OrElse DBNull.Value.Equals(ShowHyperlinkInView) Then
                    bShowAllFields = True
                Else
                    If CInt(ShowHyperlinkInView) = 2 Then
                        bShowAllFields = True
                    Else
                        m_bShowHyperlinkInView = CBool(ShowHyperlinkInView)
                    End If
                End If
                ' A missing value leaves m_bShowDecrypted as it was.
                If oShowDecrypted Is Nothing OrElse DBNull.Value.Equals(oShowDecrypted) Then
                    m_bHideDecrypted = False
                Else
                    m_bShowDecrypted = CBool(oShowDecrypted)
                End If
                ' Visible falls back to True when no value is given, which is why the row
                ' constructor reads its Visible column after this call.
                If oVisible Is Nothing OrElse DBNull.Value.Equals(oVisible) Then
                    m_bVisible = True
                Else
                    m_bVisible = CBool(oVisible)
                End If
                If oAggregateFunction Is Nothing OrElse DBNull.Value.Equals(oAggregateFunction) Then
                    m_AggregateFunction = C1.Win.C1FlexGrid.AggregateEnum.None
                Else
                    m_AggregateFunction = CType(oAggregateFunction, C1.Win.C1FlexGrid.AggregateEnum)
                End If

                Dim iCount As Integer = 0
                ' This remembers the alias number the chain starts from, so the WHERE clause can
                ' filter on the original field.
                Dim lBaseSelectNum As Long = m_lTempSelectNum
                '==================================================================================
                'CALL RECURSIVE FUNCTION TO RETURN LINKED ENTITY FOR THE CHECKOUT
                '==================================================================================
                m_IsHyperlink = IsLinkedEntityAttribute(oApplication, EntityFieldMetadata, iCount)
                If m_IsHyperlink Then
                    Dim sTargetEntityHyperlinkAttribute As String = oApplication.GetEntityAttribute(m_sHyperlinkTargetEntity, "TargetEntityHyperlinkAttribute")
                    ' An empty attribute counts as False. Otherwise the text goes through CBool,
                    ' so "True" or "1" gives True.
                    m_bTargetEntityHyperlinkAttribute = CBool(IIf(sTargetEntityHyperlinkAttribute = "", False, sTargetEntityHyperlinkAttribute))
                    If bShowAllFields Then Me.ShowHyperlinkInView = m_bTargetEntityHyperlinkAttribute
                    If m_sHyperlinkTargetEntity <> "" Then
                        Dim oEntityPermission As EntityPermissions = oApplication.GetEntityPermissions(m_sHyperlinkTargetEntity)
                        ' Read access is granted when the target's read permission is neither Deny
                        ' nor NotSet.
                        m_bAllowReadAccess = If(oEntityPermission.Read <> EntityPermissionType.Deny AndAlso oEntityPermission.Read <> EntityPermissionType.NotSet, True, False)
                    End If
                    ' The result ends in "=" so that GetLinkedFieldID can append the clicked row's
                    ' ID as a number, for example "...WHERE zViewBase0.OrderID=" followed by 42.
                    m_sSelectSQL = "SELECT " & m_sTempJoinSQL & "." & m_sHyperlinkTargetField & m_sJoinSQL & " WHERE " & m_sJoinName & CStr(lBaseSelectNum) & "." & FieldName & "="
                End If
                '==================================================================================
                If m_bHideDecrypted Then
                    m_bShowDecrypted = False
                    Return
                End If
            Else
                ' A missing application raises an error, and the empty Finally lets it reach the
                ' caller.
                Throw New Exception("To load meta data from the database, set the Application property of the field first.")
            End If

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Checks the hyperlink attribute of the Entity, and of the Linked Entity if there is one, for the EntityFieldMetaData
    ''' </summary>
    ''' <param name="oApplication">The ValroVan Variable</param>
    ''' <param name="oEntityFieldMetadata">The EntityFieldMetaData to be checked</param>
    ''' <returns>The value of the attribute, False if it is not set</returns>
    ''' <remarks></remarks>
    Private Function EntityPermissionsCheck(ByVal oApplication As ValroVan, ByVal oEntityFieldMetadata As EntityFieldMetaData) As Boolean
        ' The attribute of the field's own entity is read first. If a LinkedEntity is named, its
        ' attribute replaces the first. For example, own entity "True" and linked entity "" give
        ' False. Empty text counts as False. A True result makes IsLinkedEntityAttribute report no
        ' hyperlink.
        EntityPermissionsCheck = False
        If oEntityFieldMetadata IsNot Nothing AndAlso oApplication IsNot Nothing Then
            Dim sEntityHyperlinkAttribute As String = oApplication.GetEntityAttribute(oEntityFieldMetadata.Entity.Name, "TargetEntityHyperlinkAttribute")
            EntityPermissionsCheck = CBool(IIf(sEntityHyperlinkAttribute = "", False, sEntityHyperlinkAttribute))
            If oEntityFieldMetadata.LinkedEntity <> "" Then
                sEntityHyperlinkAttribute = oApplication.GetEntityAttribute(oEntityFieldMetadata.LinkedEntity, "TargetEntityHyperlinkAttribute")
                EntityPermissionsCheck = CBool(IIf(sEntityHyperlinkAttribute = "", False, sEntityHyperlinkAttribute))
            End If
        End If
    End Function
#End Region

End Class
