' Abstract base that holds one DataRow and gives derived classes reads with type-based defaults. A
' column's value comes back as stored unless it is DBNull, in which case a default matching the
' requested TypeCode is returned. The two indexers, by ordinal and by name, share the same default
' table. Any exception is published through ExceptionManager and yields Nothing. Derived classes
' must set CurrentRow before reading.
Imports System.Collections.Specialized
Imports Zallevia.Framework.ExceptionManagement

Public MustInherit Class ReadDataRow
    Protected m_drCurrentRow As DataRow

    Protected Property CurrentRow() As DataRow
        Get
            Return m_drCurrentRow
        End Get
        Set(ByVal value As DataRow)
            m_drCurrentRow = value
        End Set
    End Property

    Protected Default ReadOnly Property Item(ByVal Index As Integer, ByVal Type As TypeCode) As Object
        Get
            Try
                ' Non-null values come back as stored, of any type. A Nothing row or a bad index
                ' throws and ends in the Catch.
                If System.Type.GetTypeCode(CurrentRow(Index).GetType()) <> TypeCode.DBNull Then
                    Return CurrentRow(Index)
                End If
                Select Case Type
                    Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, _
                         TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Decimal
                        ' Every numeric code except Double gets a boxed Integer 0. A caller asking
                        ' for Int64 must therefore convert the result, not unbox it as Long.
                        Return 0
                    Case TypeCode.Double
                        Return 0.0R
                    Case TypeCode.Boolean
                        Return False
                    Case TypeCode.Char, TypeCode.String
                        Return ""
                    Case TypeCode.DateTime
                        ' Zero ticks equals DateTime.MinValue, which is returned for a null date.
                        Dim emptyDate As New DateTime(0L)
                        Return emptyDate
                    Case Else
                        Return Nothing
                End Select
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return Nothing
            End Try
        End Get
    End Property

    Protected Default ReadOnly Property Item(ByVal Name As String, ByVal Type As TypeCode) As Object
        Get
            Dim info As NameValueCollection
            Try
                If System.Type.GetTypeCode(CurrentRow(Name).GetType()) <> TypeCode.DBNull Then
                    Return CurrentRow(Name)
                End If
                Select Case Type
                    Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, _
                         TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Decimal
                        Return 0
                    Case TypeCode.Double
                        Return 0.0R
                    Case TypeCode.Boolean
                        Return False
                    Case TypeCode.Char, TypeCode.String
                        Return ""
                    Case TypeCode.DateTime
                        Dim emptyDate As New DateTime(0L)
                        Return emptyDate
                    Case Else
                        Return Nothing
                End Select
            Catch ex As Exception
                ' The published entry records the column name and the requested type code
                ' alongside the exception. The caller still gets Nothing.
                info = New NameValueCollection(2)
                info.Add(StringDecoder.Decode("ᒷᓊᓖᓎ"), Name)
                info.Add(StringDecoder.Decode("ᒽᓢᓙᓎ"), Type.ToString())
                ExceptionManager.Publish(ex, info)
                Return Nothing
            End Try
        End Get
    End Property

    Friend Sub New()
    End Sub
End Class
