' Wraps one metadata DataRow and exposes its columns as typed read-only properties, reading the
' row on every access, so assigning a new DataRow changes every property at once. Column names
' come from clsObjectRepository. Most text properties are trimmed, and AccessMethod maps the
' stored access text to an enum. DownloadAttempts is the only state kept outside the row and is
' set by callers.
Option Explicit On

Imports Zallevia.Framework
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.ObjectRepository.clsObjectRepository
Imports Zallevia.Framework.Metadata

Public Class ObjectRepositoryMetaDataEntry

    ''' <summary>
    ''' Unknown covers any access text that matches none of the other names.
    ''' </summary>
    Public Enum ObjectAccessMethod
        HTTP
        FTP
        DBChunks
        DBBlob
        File
        Unknown
    End Enum

    Protected m_dr As DataRow
    ''' <summary>
    ''' Not stored in the row, so it resets to 0 whenever a new entry is built for the same object,
    ''' such as after the cache is cleared.
    ''' </summary>
    Private mintDownloadAttempts As Integer = 0

    Public Sub New(ByVal dr As DataRow)
        MyBase.new()
        m_dr = dr
    End Sub

    Public Property DownloadAttempts() As Integer
        Get
            Return mintDownloadAttempts
        End Get
        Set(ByVal Value As Integer)
            mintDownloadAttempts = Value
        End Set
    End Property

    ''' <summary>
    ''' Comparison ignores case and surrounding spaces: " dbBlob " becomes "DBBLOB" and maps to
    ''' DBBlob, while an empty or unrecognised value maps to Unknown.
    ''' </summary>
    Public ReadOnly Property AccessMethod() As ObjectAccessMethod
        Get
            Dim strMethod As String
            strMethod = m_dr(clsObjectRepository.ACCESS).ToString.Trim.ToUpper
            If strMethod = "HTTP" Then
                Return ObjectAccessMethod.HTTP
            ElseIf strMethod = "FTP" Then
                Return ObjectAccessMethod.FTP
            ElseIf strMethod = "DBCHUNKS" Then
                Return ObjectAccessMethod.DBChunks
            ElseIf strMethod = "DBBLOB" Then
                Return ObjectAccessMethod.DBBlob
            ElseIf strMethod = "FILE" Then
                Return ObjectAccessMethod.File
            End If
            Return ObjectAccessMethod.Unknown
        End Get
    End Property

    Public Property DataRow() As DataRow
        Get
            Return m_dr
        End Get
        Set(ByVal Value As DataRow)
            m_dr = Value
        End Set
    End Property

    Public ReadOnly Property ObjectName() As String
        Get
            Return m_dr(clsObjectRepository.OBJECTNAME).ToString.Trim
        End Get
    End Property
    Public ReadOnly Property PackageName() As String
        Get
            Return m_dr(clsObjectRepository.PACKAGENAME).ToString.Trim
        End Get
    End Property
    ''' <summary>
    ''' The numeric and Boolean properties convert the raw value with CType, so a DBNull in those
    ''' columns raises InvalidCastException. Text properties read through ToString return an empty
    ''' string instead.
    ''' </summary>
    Public ReadOnly Property ObjectID() As Long
        Get
            Return CType(m_dr(clsObjectRepository.ID), Long)
        End Get
    End Property
    Public ReadOnly Property AlwaysCheckForUpdates() As Boolean
        Get
            Return CType(m_dr(clsObjectRepository.ALWAYSCHECK), Boolean)
        End Get
    End Property
    Public ReadOnly Property AutoRegister() As Boolean
        Get
            Return CType(m_dr(clsObjectRepository.AUTOREGISTER), Boolean)
        End Get
    End Property
    Public ReadOnly Property RegCmd() As String
        Get
            Return m_dr(clsObjectRepository.REG_CMD).ToString.Trim
        End Get
    End Property
    Public ReadOnly Property PackageProcess() As String
        Get
            Return m_dr(clsObjectRepository.PACKAGEPROCESS).ToString.Trim
        End Get
    End Property
    Public ReadOnly Property HasRelatedObjects() As Boolean
        Get
            Return CType(m_dr(clsObjectRepository.HASRELATED), Boolean)
        End Get
    End Property
    Public ReadOnly Property ActualCount() As Long
        Get
            Return CType(m_dr(clsObjectRepository.ACTUALCNT), Long)
        End Get
    End Property
    Public ReadOnly Property Bytes() As Long
        Get
            Return CType(m_dr(clsObjectRepository.BYTES), Long)
        End Get
    End Property
    Public ReadOnly Property ObjectAccessMethodID() As Long
        Get
            Return CType(m_dr(clsObjectRepository.ACCESSMETHODID), Long)
        End Get
    End Property
    Public ReadOnly Property LocalName() As String
        Get
            Return m_dr(clsObjectRepository.LOCALNAME).ToString.Trim
        End Get
    End Property
    Public ReadOnly Property ObjectDownloadPath() As String
        Get
            ' Unlike most text properties, the download paths and InternalVersion are returned
            ' untrimmed.
            Return m_dr(clsObjectRepository.DOWNLOADPATH).ToString
        End Get
    End Property
    Public ReadOnly Property ContextDownloadPath() As String
        Get
            ' Appending "" turns a Nothing result into an empty string.
            Return CType(m_dr(clsObjectRepository.CONTEXTDLPATH), String) & ""
        End Get
    End Property
    Public ReadOnly Property PackageDownloadPath() As String
        Get
            Return CType(m_dr(clsObjectRepository.PACKAGEDLPATH), String) & ""
        End Get
    End Property

    Public ReadOnly Property ServerLocation() As String
        Get
            Return m_dr(clsObjectRepository.SERVERLOC).ToString.Trim
        End Get
    End Property

    Public ReadOnly Property ServerResource() As String
        Get
            ' Trimmed after the Nothing-to-empty step, so surrounding spaces are removed as well.
            Return (CType(m_dr(clsObjectRepository.SERVERRESOURCE), String) & "").Trim
        End Get
    End Property
    Public ReadOnly Property InternalVersion() As String
        Get
            Return m_dr(clsObjectRepository.INTERNALVER).ToString
        End Get
    End Property


    ''' <summary>
    ''' Built from the trimmed package and object names joined by the metadata namespace separator,
    ''' so stray spaces in either column do not enter the name.
    ''' </summary>
    Public ReadOnly Property FullyQualifiedObjectName() As String
        Get
            Return PackageName & Metadata.ObjectTokenDelimiters.NamespaceSeparator & ObjectName
        End Get
    End Property

    ''' <summary>
    ''' Returned as text even though the name ends in ID.
    ''' </summary>
    Public ReadOnly Property ObjectTypeID() As String
        Get
            Return m_dr(clsObjectRepository.OBJECTTYPE_ID).ToString
        End Get
    End Property
End Class
